' Computes one worker's payroll concepts: attendance and productivity premiums, the savings fund
' contribution with its refunds and settlements, and grocery vouchers. Each method reads and
' writes CLS_CONCEPTO entries in the shared concepts collection by concept code, sets Total, then
' sets Exento and Gravado, and several add their result into running accumulators such as PGR1,
' EXEN or EX44. A concept flagged Capturado usually takes a manually entered Cap value instead of
' the formula. Some methods depend on others: 41B reads 40B, 41C writes 40B, and 44Z sums and then
' clears 44, 44A and 28. Each method catches its own exceptions, shows them in a message box and
' returns without rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.Tools

Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

#Region "CONCEPTOS GRAVADOS"

    ''' <summary>
    ''' The captured amount prefers Cap2 when it is nonzero and otherwise uses Cap1. Company 012
    ''' then adds a fixed month-end bonus chosen by position key. The result is copied into 53E,
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total keeps whatever value it already held,
                ' and the bonuses below are added on top of it.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' And does not short-circuit, so both sides are evaluated. A captured 200 for a
                ' matching position ends up as the captured amount plus the bonus, for example 200
                ' + 150 = 350.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid is 1-based and reads characters 5 to 7 of the trimmed position key:
                    ' "ABCD610X" gives "610", which adds 150 below. A key shorter than five
                    ' characters yields "" and matches no group. The three code groups do not
                    ' overlap, so at most one bonus applies.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' 53E is overwritten with a copy, while PGR1 is accumulated with +=. A second call
                ' in the same run therefore counts 41A twice in PGR1 but not in 53E.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1. Otherwise, only workers of company 005 in branch 005 get an
    ''' automatic amount, and any other worker keeps the previous Total, which is still added to
    ''' PGR1.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' This reads 40B's captured Cap1, not its Total, so the result does not
                        ' depend on p_41C having written 40B first.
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
    ''' A captured Cap1 is multiplied by the daily salary, so Cap1 2 with SueldoDiario 300 gives
    ''' 600. Both branches mirror the amount into 40B as fully taxable. Workers outside the
    ''' condition below leave 40B untouched.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Departments are compared after trimming, but CategoriaFactor is compared
                    ' without trimming, so a padded "S " does not qualify.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' One day's salary is granted and then cancelled if DAUS differs from
                        ' DIASO or DIASR is nonzero. For example, DAUS 2, DIASO 2 and DIASR 0 keep
                        ' the amount, while DAUS 3 sets it to 0.
                        Dim mDIF As Double = .Item("DAUS").Total - .Item("DIASO").Total
                        If mDIF <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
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
    ''' A captured Cap1 replaces Total. Otherwise the existing Total is kept. Either way the amount
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                '------------------------------------
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                '-----------------------------------
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 41D for concept 41E: a captured Cap1 or the existing Total,
    ''' added to PGR1 and fully taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '------------------------------------
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                '------------------------------------
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' The savings fund contribution is either captured or computed as daily salary times fund days
    ''' times a rate. The computed amount is capped by a limit based on the minimum wage. The final
    ''' amount is fully exempt, is mirrored to EX42 and is added to EXEN. MOD_CALCULO "F" drops
    ''' vacation days, and when 42 is not flagged IsFiniquito it also zeroes the concept.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mVALOR_CALCULADO As Double
        Dim mPolitica_1 As Double
        Dim mVACACIONES As Double
        Dim mtempo As Double


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mSalMinimo22 As Double = gPARAMS02.SalarioMinimoZona
                        Dim mDIAS_VACA As Double = .Item("DVAC").Total
                        ' In mode "F", vacation days are left out of both the limit base and the
                        ' fund day count.
                        If MOD_CALCULO = "F" Then mDIAS_VACA = 0
                        ' The limit is 13% of ten 30-day minimum wages, converted to a daily rate
                        ' and then multiplied by the day base. With a minimum of 200: 200 × 30 ×
                        ' 10 × 0.13 = 7800, which is 260 a day, so 15 days give 3900.
                        Dim mLimite As Double = (mSalMinimo22 * 30 * 10) * 0.13
                        ' The limit's day base uses DNOM and DIASO, while the fund day count below
                        ' uses DVIG minus net absences, so the two bases can differ.
                        mLimite = (mLimite / 30) * (.Item("DNOM").Total + mDIAS_VACA + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)



                        Dim mDIAS_PERIODO As Integer = mPERIODO.Dias
                        '---------------------
                        If mCONCEPTOS.Item("42").Capturado() Then
                            ' A nonzero Cap1 is the amount itself. A captured zero means no
                            ' contribution. The captured amount is not compared against the limit.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mVALOR_CALCULADO = mCONCEPTOS.Item("42").Total
                            Else
                                mVALOR_CALCULADO = 0
                                mCONCEPTOS.Item("42").Total = mVALOR_CALCULADO
                            End If
                            ' In mode "F", a concept not flagged IsFiniquito is wiped and
                            ' uncaptured, so the captured value does not carry into the
                            ' settlement.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mVALOR_CALCULADO = 0
                                mCONCEPTOS.Item("42").Cap1 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Cap2 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Cap3 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Total = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The captured amount is fully exempt, which leaves Gravado at 0. The
                            ' common block below rewrites these same values.
                            .Item("42").Exento = mVALOR_CALCULADO
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        Else

                            ' The lists are matched by whole key. The jump skips every write, so
                            ' 42, EX42 and EXEN keep whatever they held before.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo SAL_FUNCION
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo SAL_FUNCION
                            Dim mDIAS_FONDO As Double
                            mPolitica_1 = .Item("DVIG").Total + mDIAS_VACA + .Item("SEPD").Total + .Item("DPEND").Total

                            mVACACIONES = mDIAS_VACA + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            'corregimos el calculo del fondo de ahorro a validar tambien lo que se calcula en la quincena que fua a menos
                            mDIAS_FONDO = .Item("DVIG").Total + mVACACIONES - (.Item("DAUS").Total - .Item("DIASO").Total)
                            If mDIAS_FONDO <= 0 Then mDIAS_FONDO = 0

                            Dim mPORC_FA As Double
                            ' The first character of the trimmed worker type picks the rate: "S"
                            ' selects FondoAhorroSp, and anything else, including an empty type,
                            ' selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPORC_FA = gPARAMS02.FondoAhorroSp
                            Else
                                mPORC_FA = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: SueldoDiario 400, 14 days and a rate of 0.1 give 560. Cap1
                            ' stores the day count, not the money amount.
                            mVALOR_CALCULADO = mTRABAJADOR.SueldoDiario * mDIAS_FONDO * mPORC_FA
                            .Item("42").Cap1 = mDIAS_FONDO
                            .Item("42").Total = mVALOR_CALCULADO
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mVALOR_CALCULADO = 0
                                mCONCEPTOS.Item("42").Cap1 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Cap2 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Cap3 = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Total = mVALOR_CALCULADO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' The cap applies only on the computed path. A daily salary of 5000
                            ' with 14 days at 0.1 gives 7000, which a 3900 limit reduces to 3900.
                            If mVALOR_CALCULADO > mLimite Then
                                mVALOR_CALCULADO = mLimite
                            End If

                        End If


                        ' This final write makes the whole amount exempt, mirrors it into EX42 and
                        ' accumulates it into EXEN.
                        .Item("42").Total = mVALOR_CALCULADO
                        .Item("EX42").Total = mVALOR_CALCULADO
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = mVALOR_CALCULADO
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        ' For payroll type 6, concepts 42 and EX42 are zeroed after the amount has
                        ' already been added to EXEN.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' The target of the department and position exclusion jumps. Normal flow also reaches it after the
' Try block.
SAL_FUNCION:
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero. A
    ''' concept that is not captured keeps its Total. Exento and Gravado are both set to 0, and
    ''' nothing is added to PGR1 or EXEN.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes only the worker, period and concepts. A captured Cap1 replaces Total, which is added
    ''' to PGR1 as fully taxable. Concept 43 is also written by
    ''' p_43_LiquidacionFondoAhorroTrabajador, so the method that runs later decides its value.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                '------------------------------------
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                '------------------------------------
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)

        End Try

    End Function

#End Region

#Region "OTROS CALCULOS"

    ''' <summary>
    ''' A captured concept takes the first nonzero Cap value. Otherwise the amount comes from
    ''' CLS_TRABAJADORc.GetFAEspecial. Only the computed path sets Exento and Gravado and adds to
    ''' EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES

                With mTRABAJADOR

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = mCONCEPTOS.Item("44")
                    With mCONCEPTO
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else

                            'Obtenemos lo que debe pagarsele al trabajador, cuando la empresa le descuenta de mas cada que se liquida el viernes
                            '--------------------------------------------
                            'OBTENER 44 FONDO DE AHORRO A PAGAR POR EMPRESA AL TRABAJADOR
                            '--------------------------------------------
                            Dim mMONTO_CREDITO As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "T")

                            .Total = mMONTO_CREDITO
                            .Exento = mMONTO_CREDITO
                            .Gravado = 0
                            ' EX44 is accumulated with +=, so it collects both 44 and 44A when
                            ' both are computed.
                            mCONCEPTOS.Item("EX44").Total += mMONTO_CREDITO
                            '------------------------------------------
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A, passing the flag "E" to GetFAEspecial and adding the computed
    ''' amount to the same EX44 accumulator.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES

                With mTRABAJADOR

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = mCONCEPTOS.Item("44A")
                    With mCONCEPTO
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            'Obtenemos lo que debe pagarsele al trabajador, cuando la empresa le descuenta de mas cada que se liquida el viernes
                            '--------------------------------------------
                            'OBTENER 44 FONDO DE AHORRO A PAGAR POR EMPRESA AL TRABAJADOR
                            '--------------------------------------------
                            Dim mMONTO_CREDITO As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "E")

                            .Total = mMONTO_CREDITO
                            .Exento = mMONTO_CREDITO
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += mMONTO_CREDITO

                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 43, the same code p_43_ValesGasolina_ writes. A captured concept takes the
    ''' first nonzero Cap value. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = mCONCEPTOS.Item("43")

                With mCONCEPTO
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Division binds first, so this is 54's annual accumulation minus half of
                        ' 71's Total. For example, 1000 - 300 / 2 = 850.
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                    End If
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador but writes 43A, so when
    ''' neither concept is captured, 43 and 43A get identical amounts.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = mCONCEPTOS.Item("43A")

                With mCONCEPTO
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then clears their Totals. It must therefore run after
    ''' p_44 and p_44A, and a second uncaptured call yields 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If 44Z is captured but all three Cap values are zero, Total keeps its previous
                ' value instead of being set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    'Conceptos que debe pagarsele al trabajador, cuando la empresa le descuenta de mas cada que se liquida el viernes
                    '--------------------------------------------
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source Totals are cleared in both branches. Their Exento fields and
                ' the EX44 accumulator are not touched.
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
    ''' The voucher amount is daily salary times the days paid in the period times ValesDespensaSp.
    ''' It is capped at a daily reference value times (15 + DPEND). The exempt portion is written to
    ''' concept 49.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRAB As CLS_TRABAJADORc = Nothing

        Try

            Dim PERIODO As CLS_PERIODO
            'PROCESO PERIODO
            PERIODO = mPERIODO
            'PROCESO TRABAJADOR
            TRAB = mTRABAJADOR
            'PROCESO CONCEPTOS
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            'INICIO DE LOGICA DEL CALCULO -----------------------------------------------------------------------------------------------------------------
            Dim mDIAS_AUS_TOTAL As Double = mCONCEPTOS1.Item("DVIG").Total + mCONCEPTOS1.Item("DVAC").Total + mCONCEPTOS1.Item("SEPD").Total + mCONCEPTOS1.Item("DPEND").Total
            ' The parenthesised difference is subtracted as a whole. For example, DVIG 15, no
            ' vacation, DAUS 2 and DIASO 1 give 14.
            mDIAS_AUS_TOTAL -= mCONCEPTOS1.Item("DAUS").Total - mCONCEPTOS1.Item("DIASO").Total

            ' A worker hired inside the period is instead paid for the inclusive days from hire to
            ' period end, ignoring absences. A hire on the 10th with the period ending on the 15th
            ' gives 6.
            If TRAB.FechaIngreso >= PERIODO.FechaInicial And TRAB.FechaIngreso <= PERIODO.FechaFinal Then
                mDIAS_AUS_TOTAL = DateDiff(DateInterval.Day, TRAB.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            Dim mDIAS_AUS_TOTAL_ACUM As Double = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual
            mDIAS_AUS_TOTAL_ACUM -= mANUAL.Item("DAUS").AcumuladoMensual - mANUAL.Item("DIASO").AcumuladoMensual

            Dim mDIAS_AUS_SUM As Double = mDIAS_AUS_TOTAL + mDIAS_AUS_TOTAL_ACUM

            Dim DiasMes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' IIf evaluates both arguments. The UMA daily value applies only when Aplica_Uma is
            ' exactly "SI", which is compared without trimming. Otherwise SalarioMinimoDf is used.
            Dim mUMA_DIARIO_ As Double = IIf(TRAB.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: a reference of 100 with DPEND 0 gives a limit of 1500.
            Dim mlimite As Double = mUMA_DIARIO_ * (15 + mCONCEPTOS1.Item("DPEND").Total)


            Dim mTMP_VALOR_FIJO As Double = 0
            ' A captured nonzero Cap1 is the amount, and a captured zero gives 0.
            If mCONCEPTOS1.Item("45").Capturado Then

                If mCONCEPTOS1.Item("45").Cap1 <> 0 Then
                    mTMP_VALOR_FIJO = mCONCEPTOS1.Item("45").Cap1
                Else
                    mTMP_VALOR_FIJO = 0
                End If

            Else
                ' Only factor category S gets an automatic amount. Other categories stay at 0.
                If TRAB.CategoriaFactor.Trim = "S" Then
                    Dim mPROC_PORC As Double
                    mPROC_PORC = gPARAMS02.ValesDespensaSp
                    mTMP_VALOR_FIJO = TRAB.SueldoDiario * mDIAS_AUS_TOTAL * mPROC_PORC
                End If
            End If

            ' The cap also applies to captured amounts, so the IIf below receives a value that is
            ' already within the limit.
            If mTMP_VALOR_FIJO > mlimite Then mTMP_VALOR_FIJO = mlimite
            mCONCEPTOS1.Item("45").Total = mTMP_VALOR_FIJO

            Dim tmpValor As Double

            tmpValor = IIf(mCONCEPTOS1.Item("45").Total <= mlimite, mCONCEPTOS1.Item("45").Total, mlimite)

            ' Concept 49 receives the exempt amount as both Total and Exento. Because the cap has
            ' already been applied, 45's Gravado comes out as 0.
            mCONCEPTOS1.Item("49").Total = tmpValor
            mCONCEPTOS1.Item("49").Exento = tmpValor
            mCONCEPTOS1.Item("45").Gravado = mCONCEPTOS1.Item("45").Total - mCONCEPTOS1.Item("49").Exento

        Catch ex As Exception

            ' The message includes the trimmed worker key.
            MessageBox.Show("p_45_VALES_DESPENSA_ " & "(" & TRAB.Clave.Trim & "): " & ex.Message)

        End Try


    End Function


#End Region


End Class
