' Computes payroll concept amounts for one worker in one period: attendance and productivity
' premiums, fuel vouchers, the savings-fund contribution and its interest, and fund refunds and
' liquidations. Each method reads and writes CLS_CONCEPTO entries in the shared mCONCEPTOS
' collection, keyed by concept code. A captured concept (Capturado with Cap1..Cap3) overrides the
' computed amount. Many methods add their Total into the PGR1 accumulator and set Gravado = Total
' - Exento. Call order matters because methods read totals that others write: 41C writes 40B, 44Z
' sums 44, 44A and 28 and then zeroes them, and 41C and 42 need the day counters (DAUS, DIASO,
' DVAC, DVIG and others) already filled.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GlOBAL.mod_Fechas
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_COMPLEMENTO_SUELDO
Imports LORVAVEX.ESPIRIT.MOD_SERVICIOS

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes Total from the captured values, preferring Cap2 when it is non-zero and otherwise
    ''' using Cap1. When nothing is captured, Total keeps whatever it already held. For company 012
    ''' in a month-end period, a fixed bonus is then added, chosen by characters 5 to 7 of the
    ''' trimmed position key. The three code groups do not overlap, so at most one bonus applies.
    ''' The result is copied to 53E, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mVENTA_MES As Double
            Dim mCONTIENE_RAYA, mEXISTE_INCAPACIDAD1, mEXISTE_INCAPACIDAD2 As Boolean

            With mCONCEPTOS

                Dim mPERIODO_ACTUAL = mPERIODO
                Dim TRABAJADOR = mTRABAJADOR

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO_ACTUAL.IsMesFin Then
                    ' Mid is 1-based, so for the key "ABCD605X" it yields "605" and adds 100. A
                    ' key shorter than 5 characters yields "" and gets no bonus.
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" _
                       Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A amount, not accumulated, so it always
                ' mirrors the latest result.
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is a running sum, so calling this method twice in the same pass adds the
                ' premium twice.
                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' The error is shown in a blocking message box and the method simply ends. Any concept
            ' fields already written before the failure keep their new values.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount uses Cap1 only. When nothing is captured, only company 005 at branch 005
    ''' gets a value, taken from the captured Cap1 of 40B rather than from its Total. Every other
    ''' worker keeps the existing Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim TRABAJADOR = mTRABAJADOR

                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is a number of days multiplied by the daily wage: Cap1 = 2 with
    ''' SueldoDiario = 300 gives 600. When not captured, only the listed company, category, worker
    ''' type and department combination gets one day's wage as the premium. In both branches the
    ''' same amount is written to 40B as fully taxable; otherwise 40B is left untouched.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mDIAS_SALARIO As Double

            With mCONCEPTOS

                Dim TRABAJADOR = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else
                    If TRABAJADOR.ClaveCompania.Trim = "002" And TRABAJADOR.CategoriaFactor = "S" And (TRABAJADOR.TipoTrabajador.Trim = "SNA" Or TRABAJADOR.TipoTrabajador.Trim = "SPA") And (TRABAJADOR.ClaveDepartamento.Trim = "304" Or TRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        .Item("41C").Total = TRABAJADOR.SueldoDiario

                        ' The premium is lost when DAUS - DIASO is non-zero or when any DIASR days
                        ' exist. For example, DAUS = 1 and DIASO = 1 give 0, so the premium is
                        ' kept. DAUS = 2 and DIASO = 1 give 1, so the premium drops to 0.
                        mDIAS_SALARIO = .Item("DAUS").Total - .Item("DIASO").Total
                        If mDIAS_SALARIO <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0

                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    End If
                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 replaces Total; otherwise the Total set earlier is used. Either way the
    ''' amount goes into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as 41D: a captured Cap1 or the existing Total is added to PGR1, and the
    ''' full amount is taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings-fund contribution, capped by a limit derived from the zone minimum
    ''' wage, and records the whole amount as exempt in both 42 and EX42. It also adds that amount
    ''' to EXEN. MOD_CALCULO = "F" drops vacation days and clears any 42 entry that is not flagged
    ''' IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Try

            Dim mDIAS_SALARIO, mDias_Periodo As Double
            Dim mFOndo_ActualStr As String
            Dim mSUELDO_ULT_30_DIAS As Double
            Dim mFaltas As Double = 0
            Dim mIncapacidades As Double = 0
            Dim mDiasBase52 As Double = 0

            Dim mVENTA_MES As Double
            Dim mCONTIENE_RAYA, mEXISTE_INCAPACIDAD1, mEXISTE_INCAPACIDAD2 As Boolean

            Dim mPERIODO_ACTUAL = mPERIODO
            Dim TRABAJADOR = mTRABAJADOR
            Dim mMANUALES = mANUALES
            Dim mACTION As Boolean

            Dim SueldoMinimo As Double
            Dim mDiasDisfrute As Double
            Dim mFondo_Actual, mDiasFondoAplicar As Double
            Dim mDiasPeriodo As Integer
            Dim mValor_dia_fa, mFonndoMedio30Dias As Double

            Dim mDIAS_SALARIO2 As Double


            With mCONCEPTOS
                SueldoMinimo = gPARAMS02.SalarioMinimoZona
                ' Vacation days (DVAC) count toward both the cap and the fund days, except when
                ' MOD_CALCULO is "F".
                mDiasDisfrute = .Item("DVAC").Total

                If MOD_CALCULO = "F" Then
                    mDiasDisfrute = 0
                End If

                ' The cap is 10 × 30 days of minimum wage at 13%, prorated by paid days. With
                ' SalarioMinimoZona = 100 this gives 3900 per 30 days, or 130 per day. Fifteen
                ' counted days (DNOM + vacation + SEPD + DPEND + DIASO) then cap the fund at 1950.
                mFonndoMedio30Dias = SueldoMinimo * 30 * 10 * 0.13
                mFonndoMedio30Dias = mFonndoMedio30Dias / 30 * (.Item("DNOM").Total + mDiasDisfrute + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                mDiasPeriodo = mPERIODO_ACTUAL.Dias

                ' A captured amount comes from Cap1 only, and a zero Cap1 means no fund. This
                ' branch never compares the amount against the cap.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mFondo_Actual = mCONCEPTOS.Item("42").Total
                    Else
                        mFondo_Actual = 0
                        mCONCEPTOS.Item("42").Total = mFondo_Actual
                    End If

                    ' In mode F, a concept not flagged IsFiniquito is wiped, including its
                    ' captured values. Resetting Capturado means later code treats it as not
                    ' captured.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondo_Actual = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo_Actual
                        mCONCEPTOS.Item("42").Cap2 = mFondo_Actual
                        mCONCEPTOS.Item("42").Cap3 = mFondo_Actual
                        mCONCEPTOS.Item("42").Total = mFondo_Actual
                        mCONCEPTOS.Item("42").Capturado = 0
                    End If

                    .Item("42").Exento = mFondo_Actual
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                Else
                    ' The parameter lists (spaces removed) and the key are both wrapped in
                    ' commas, so "30" does not match inside "130", the first and last entries
                    ' match too, and a blank key matches nothing. Leaving here skips everything
                    ' below, so EXEN is not increased and 42 keeps the Total it already had.
                    If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    End If


                    mDias_Periodo = .Item("DVIG").Total + mDiasDisfrute + .Item("SEPD").Total + .Item("DPEND").Total

                    ' The fund days are period days (DVIG) plus vacation, DIASC, DPEND and SEPD,
                    ' minus DAUS - DIASO, with a floor of zero. For example, DVIG = 15, DAUS = 2
                    ' and everything else 0 give 13 days.
                    mDIAS_SALARIO = mDiasDisfrute + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    mDiasBase52 = .Item("DAUS").Total - .Item("DIASO").Total

                    mDias_Periodo = .Item("DVIG").Total + mDIAS_SALARIO - mDiasBase52

                    If mDias_Periodo <= 0 Then mDias_Periodo = 0

                    ' A trimmed worker type starting with "S" uses the FondoAhorroSp rate; any
                    ' other worker type, including a blank one, uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFondo_Actual = gPARAMS02.FondoAhorroSp
                    Else
                        mFondo_Actual = gPARAMS02.FondoAhorroCp
                    End If

                    ' The amount is daily wage × days × rate. With SueldoDiario = 300, 13 days and
                    ' a rate of 0.1, it is 390.
                    mFondo_Actual = TRABAJADOR.SueldoDiario * mDias_Periodo * mFondo_Actual

                    ' Cap1 records the days used. Total holds the uncapped amount for now and is
                    ' replaced below by the capped value.
                    .Item("42").Cap1 = mDias_Periodo
                    .Item("42").Total = mFondo_Actual

                    ' The mode F clearing is applied before the cap, so a cleared fund stays at
                    ' zero.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondo_Actual = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo_Actual
                        mCONCEPTOS.Item("42").Cap2 = mFondo_Actual
                        mCONCEPTOS.Item("42").Cap3 = mFondo_Actual
                        mCONCEPTOS.Item("42").Total = mFondo_Actual
                        mCONCEPTOS.Item("42").Capturado = 0
                    End If

                    ' Continuing the examples, 390 is below a 1950 cap and is kept; 2500 would be
                    ' reduced to 1950.
                    If mFondo_Actual > mFonndoMedio30Dias Then
                        mFondo_Actual = mFonndoMedio30Dias
                    End If

                End If

                ' Both branches meet here, so Total, Exento and the EX42 mirror all get the same
                ' amount. This leaves 42 with Gravado = 0.
                .Item("42").Total = mFondo_Actual

                .Item("EX42").Total = mFondo_Actual
                .Item("EXEN").Total += .Item("EX42").Total

                .Item("42").Exento = mFondo_Actual
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                ' For payroll type 6 the concept and its exempt mirror end at zero, and the
                ' amount already added to EXEN is taken back out.
                If mPERIODO_ACTUAL.TipoNomina = 6 Then
                    .Item("EXEN").Total -= .Item("EX42").Total
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If


                ' For company 001, the worker's row in gdtDATOsEXTRAS decides whether the
                ' executive complement applies. A missing row or a null COMP_EJECUTIVA counts as
                ' False.
                If TRABAJADOR.ClaveCompania.Trim = "001" Then
                    Dim mComplemento As Boolean = False
                    Dim mDR_() As DataRow
                    ' Single quotes in the worker key are doubled so they do not end the string
                    ' literal in the DataTable filter expression.
                    mDR_ = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If mDR_.Length > 0 Then
                        mComplemento = IIf(Not IsDBNull(mDR_(0).Item("COMP_EJECUTIVA")), mDR_(0).Item("COMP_EJECUTIVA"), False)
                    End If


                    Dim mMsg As New MessageBoxButtons
                    If mComplemento = True Then
                        Dim mRes As String

                        ' When the complement applies and concept 13 is positive, the final fund
                        ' amount is subtracted from it and the remainder is fully taxable. If 42
                        ' exceeds 13, then 13 becomes negative. For payroll type 6, 42 is already
                        ' zero here, so 13 is unchanged.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total = .Item("13").Total - .Item("42").Total

                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount uses the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are zero.
    ''' Without capture, Total is left as is. The interest is neither added to PGR1 or EXEN nor
    ''' split, because Exento and Gravado are both set to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mIdConcepto As CLS_CONCEPTO

            mIdConcepto = mCONCEPTOS.Item("42A")

            If mIdConcepto.Capturado Then
                If mIdConcepto.Cap1 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap1
                ElseIf mIdConcepto.Cap2 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap2
                ElseIf mIdConcepto.Cap3 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap3
                Else
                    mIdConcepto.Total = 0
                End If
            End If

            mIdConcepto.Exento = 0
            mIdConcepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fuel vouchers take the captured Cap1, or keep the existing Total. The amount is added to
    ''' PGR1 as fully taxable. Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador,
    ''' so whichever of the two runs later sets its final Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as 42A for captured values. When nothing is captured, the refund equals
    ''' the current balance of saldo 54. Exento and Gravado are left at 0, so the amount is not
    ''' split for tax.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mIdConcepto As CLS_CONCEPTO
                Dim mANTERIOR As CLS_CONCEPTO
                Dim mMANUALES As CLS_COLLECTION_CONCEPTOS

                mMANUALES = mANUALES

                mIdConcepto = .Item("44")

                If mIdConcepto.Capturado Then

                    If mIdConcepto.Cap1 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap1
                    ElseIf mIdConcepto.Cap2 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap2
                    ElseIf mIdConcepto.Cap3 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap3
                    Else
                        mIdConcepto.Total = 0
                    End If

                Else
                    ' When saldo 54 is absent, the lookup yields Nothing, and Total keeps its
                    ' previous value instead of being zeroed.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        mIdConcepto.Total = mSALDOS.Item("54").Saldo
                    End If

                End If


                mIdConcepto.Exento = 0
                mIdConcepto.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 for the company share: the value is captured, or else comes from the saldo 54A
    ''' balance when that entry exists. No tax split is made.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mIdConcepto As CLS_CONCEPTO
                Dim mANTERIOR As CLS_CONCEPTO
                Dim mMANUALES As CLS_COLLECTION_CONCEPTOS

                mMANUALES = mANUALES

                mIdConcepto = .Item("44A")

                If mIdConcepto.Capturado Then

                    If mIdConcepto.Cap1 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap1
                    ElseIf mIdConcepto.Cap2 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap2
                    ElseIf mIdConcepto.Cap3 <> 0 Then
                        mIdConcepto.Total = mIdConcepto.Cap3
                    Else
                        mIdConcepto.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        mIdConcepto.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                mIdConcepto.Exento = 0
                mIdConcepto.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount uses the first non-zero of Cap1..Cap3. Otherwise Total is the annual
    ''' accumulation of 54 minus half the current Total of 71: AcumuladoAnual = 5000 and 71 = 1000
    ''' give 4500. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mIdConcepto As CLS_CONCEPTO

            mIdConcepto = mCONCEPTOS.Item("43")

            If mIdConcepto.Capturado Then
                If mIdConcepto.Cap1 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap1
                ElseIf mIdConcepto.Cap2 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap2
                ElseIf mIdConcepto.Cap3 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap3
                Else
                    mIdConcepto.Total = 0
                End If
            Else
                mIdConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same cascade and the same formula as concept 43, also based on 54 and 71, but
    ''' writes the result to 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mIdConcepto As CLS_CONCEPTO

            mIdConcepto = mCONCEPTOS.Item("43A")

            If mIdConcepto.Capturado Then
                If mIdConcepto.Cap1 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap1
                ElseIf mIdConcepto.Cap2 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap2
                ElseIf mIdConcepto.Cap3 <> 0 Then
                    mIdConcepto.Total = mIdConcepto.Cap3
                Else
                    mIdConcepto.Total = 0
                End If
            Else
                mIdConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines the worker refund (44), the company refund (44A) and concept 28 into 44Z. It must
    ''' run after all three are final: 44 = 1000, 44A = 1000 and 28 = 50 give 2050.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' A captured 44Z uses the first non-zero of Cap1..Cap3 instead of the sum.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    Else
                        .Item("44Z").Total = 0
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source totals are zeroed in both branches, so their amounts appear
                ' only once, inside 44Z. Even when 44Z is captured, the computed 44, 44A and 28
                ' are discarded.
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

End Class
