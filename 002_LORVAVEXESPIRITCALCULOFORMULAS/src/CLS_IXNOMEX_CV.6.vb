' Payroll concept formulas for attendance and productivity bonuses, the savings fund, its
' interest, refunds and liquidation, gasoline vouchers and grocery vouchers. Each public function
' receives the worker, the period and the concept collection, and writes the result straight onto
' the concepts in that collection: Total, and usually Exento and Gravado. Amounts are taken from
' captured values (Capturado with Cap1 to Cap3) or derived from other concepts, worker fields,
' balances and gPARAMS02 limits. Several functions add into the running accumulators PGR1 or PSGR,
' or read and clear totals that other functions produced, so the order of calls changes the
' results. Errors are caught per function and shown in a message box, and the collection keeps
' whatever was already written.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONEXIONES
Imports LORVAVEX.ESPIRIT.MOD_ENCRIPTA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_APP
Imports LORVAVEX.ESPIRIT.MOD_REPORTES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
#End Region ' Imports

Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes concept 41A from its capture and then adds a fixed month-end bonus by position for
    ''' company 012. The result is copied to 53E and added to PGR1. When 41A was not captured, the
    ''' bonuses are added on top of whatever Total the concept already holds, so the function
    ''' expects a single call per calculation.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Among the captured values, a nonzero Cap2 takes precedence over Cap1. For
                    ' example, Cap1 = 200 with Cap2 = 0 gives 200, while Cap2 = 250 gives 250
                    ' whatever Cap1 holds.
                    If mCONCEPTOS.Item("41A").Capturado Then
                        If mCONCEPTOS.Item("41A").Cap2 = 0 Then
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                        Else
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                        End If
                    End If
                    'V 2.2.4.19 Se agrga puesto PGC
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                        ' Mid is 1-based, so this compares characters 5 to 7 of the trimmed
                        ' position key: "ABCD605X" yields "605" and adds 100. Keys shorter than
                        ' five characters yield an empty or short string and match nothing. The
                        ' three code sets do not overlap, so at most one bonus applies.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                    ' 53E mirrors 41A only after the bonuses are added. PGR1 is incremented rather
                    ' than assigned, so it totals every concept that feeds it in this run.
                    mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                End With
                'V2.2.2.42 Se quita Cond 
                '2.2.3 Todos Exentos
                .Item("41A").Exento = 0
                ' Because the exempt part is forced to zero, Gravado always equals Total.
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' Any exception stops the remaining steps but keeps the assignments already made, such
            ' as a Total set without its PGR1 contribution.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 41B takes Cap1 when captured. Otherwise, only for company 005 and branch 005, it copies the
    ''' captured Cap1 of 40B, not the Total of 40B. In every other case the existing Total is kept
    ''' and still added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    Else
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total
                    '2.2.3 Todos Exentos
                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 41C, when captured, holds a number of days that is paid at the daily salary. For example,
    ''' Cap1 = 2 with SueldoDiario = 300 gives 600. The same amount is written to 40B as fully
    ''' taxed, so this function overwrites any 40B Total computed before it.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    Else
                        'IF EMPRESA='002' AND TIPO_DE_TRABAJADOR='SNA' AND ASIS_UNICO='S'
                        'Mecanica y pintura (por el momento)
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            ' The automatic case, for company 002, factor S, SNA or SPA workers in
                            ' departments 304 or 1022, starts from one day's salary.
                            ' CategoriaFactor is compared without Trim, so a padded value will not
                            ' match.
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' The bonus is lost when DAUS differs from DIASO in either direction,
                            ' or when DIASR is nonzero. For example, DAUS 1, DIASO 1 and DIASR 0
                            ' give a base of 0, so the day's salary is kept.
                            Dim BaseAsistencia As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If BaseAsistencia <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End If
                    ' PGR1 receives 41C on every path, including its prior Total when neither
                    ' branch assigned one.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    '2.2.3 Todos Exentos
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 41D takes Cap1 when captured and otherwise keeps its existing Total. It is added to PGR1 and
    ''' is fully taxed.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                .Item("PGR1").Total += .Item("41D").Total
                '2.2.3 Todos Exentos
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 41E follows the same rule as 41D: Cap1 when captured, otherwise the existing Total, added to
    ''' PGR1 and fully taxed.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                '2.2.3 Todos Exentos
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings fund contribution 42. It is either captured or paid as days × daily
    ''' salary × rate. The payment is capped by a period-prorated limit, and the exempt part is
    ''' limited by what remains of the exempt allowance, which is recorded in EX42. The taxable
    ''' remainder goes to PSGR. Aguinaldo payrolls (TipoNomina 6) zero the concept, and for company
    ''' 001 executives the amount is deducted from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim mBaseFondoAhorro, mLimite, mFaltas, mLimiteAnual, mVacacionesFondoAhorro As Double
        Dim VALOR_DIARIO_UMA, dVacacionesFA, DNOM, mFONDO_AHORRO As Double
        Dim Dias As Integer
        Dim mTOTAL_FALTAS As Double = 0
        Dim mTotalAsistencia As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    'SALARIO MINIMO O UMA
                    'V2.2.3.33 Se aplica UMA_Diario
                    VALOR_DIARIO_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    'BASE DE FA  =  A  * B
                    'A  10 DIAS DE SALARIO QUE LO 
                    'B  IMPORTE DEL UMA
                    'V2.2.3.33 Se aplica UMA_Diario
                    Dim IMPORTE_DEL_UMA As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Vacation days enter both the prorated limit and the paid days. In
                    ' calculation mode "F" they are ignored.
                    dVacacionesFA = mCONCEPTOS("DVAC").Total
                    If MOD_CALCULO = "F" Then
                        dVacacionesFA = 0
                    End If
                    With mCONCEPTOS
                        DNOM = .Item("DNOM").Total
                        mVacacionesFondoAhorro = dVacacionesFA '28/11/2018
                        'LIMITE
                        mLimite = VALOR_DIARIO_UMA * 30 * 10 * 0.13
                        ' The monthly cap is 13% of ten months of the daily value, prorated per
                        ' day over the paid days. With a daily value of 100: 100 × 30 × 10 × 0.13
                        ' = 3900, and 3900 / 30 = 130 per day. With DNOM 7 and the other day
                        ' counts 0, the cap is 910.
                        mLimite = mLimite / 30 * (DNOM + mVacacionesFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                        'LIMITE ANUAL
                        mLimiteAnual = IMPORTE_DEL_UMA * 30 * 10 * 0.13
                        ' The same cap is computed on IMPORTE_DEL_UMA, reduced by the exempt
                        ' amount already accumulated in EX42 for the month, and floored at zero.
                        ' For example, 3900 − 1000 = 2900, while an accumulated 4500 gives 0.
                        mLimiteAnual -= mANUALES("EX42").AcumuladoMensual 'GASTO EXECNTO MENSUAL
                        mLimiteAnual = IIf(mLimiteAnual <= 0, 0, mLimiteAnual) 'SI SE DIO DE ALTA A MITAD DEL AÑO
                        'V 2.2.4.0
                        Dias = mPERIODO.Dias
                    End With
                    With mCONCEPTOS
                        ' In the captured case, a nonzero Cap1 is both the payment and the full
                        ' exempt amount. Neither limit is checked on this path.
                        If .Item("42").Capturado Then
                            If Not .Item("42").Cap1 = 0 Then
                                .Item("42").Total = .Item("42").Cap1
                                mBaseFondoAhorro = .Item("42").Total
                            Else
                                mBaseFondoAhorro = 0
                                .Item("42").Total = mBaseFondoAhorro
                            End If
                            ' In mode "F", a concept not marked IsFiniquito is wiped and
                            ' un-captured, so nothing is paid in that mode.
                            If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
                                mBaseFondoAhorro = 0
                                .Item("42").Cap1 = mBaseFondoAhorro
                                .Item("42").Cap2 = mBaseFondoAhorro
                                .Item("42").Cap3 = mBaseFondoAhorro
                                .Item("42").Total = mBaseFondoAhorro
                                .Item("42").Capturado = False
                            End If
                            .Item("42").Exento = mBaseFondoAhorro
                        Else
                            ' The exclusion parameters are comma-delimited lists, and the key is
                            ' wrapped in commas so that "30" cannot match "304". Entries at either
                            ' end of a list need their own leading or trailing comma to match.
                            ' Leaving here keeps the prior values of 42, EX42, PSGR and 13.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            mFaltas = .Item("DVIG").Total + dVacacionesFA + .Item("SEPD").Total + .Item("DPEND").Total
                            'V.2.2.2.30.2 Se quita D.A.U.S. en Faltas 
                            mTOTAL_FALTAS = dVacacionesFA + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                            'Cambio del 08/10/2012
                            mTotalAsistencia = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Despite its name, mFaltas ends up as the number of days paid: DVIG +
                            ' vacations + DIASC + DPEND + SEPD − (DAUS − DIASO), floored at 0. For
                            ' example, DVIG 7, DAUS 1, DIASO 0 and the rest 0 give 6 days.
                            mFaltas = (.Item("DVIG").Total + mTOTAL_FALTAS) - mTotalAsistencia

                            If mFaltas <= 0 Then
                                mFaltas = 0
                            End If

                            ' Worker types starting with "S" use the FondoAhorroSp rate. All other
                            ' types use FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mFONDO_AHORRO = gPARAMS02.FondoAhorroSp
                            Else
                                mFONDO_AHORRO = gPARAMS02.FondoAhorroCp
                            End If

                            ' With a salary of 300, 6 days and a rate of 0.1, the base is 180.
                            ' Cap1 keeps the day count, not a money amount.
                            mBaseFondoAhorro = (mTRABAJADOR.SueldoDiario * mFaltas) * mFONDO_AHORRO
                            .Item("42").Cap1 = mFaltas
                            .Item("42").Total = mBaseFondoAhorro

                            If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
                                mBaseFondoAhorro = 0
                                .Item("42").Cap1 = mBaseFondoAhorro
                                .Item("42").Cap2 = mBaseFondoAhorro
                                .Item("42").Cap3 = mBaseFondoAhorro
                                .Item("42").Total = mBaseFondoAhorro
                                .Item("42").Capturado = False
                            End If

                            'EXENTO POR SALARIO MINIMO
                            If (mBaseFondoAhorro > mLimite) Then
                                mBaseFondoAhorro = mLimite
                            End If

                            'EXENTO POR LIMITES ANUALES DE clase trabajador secc.D
                            If mBaseFondoAhorro > mLimiteAnual Then
                                .Item("42").Exento = mLimiteAnual
                            Else
                                .Item("42").Exento = mBaseFondoAhorro
                            End If
                        End If
                        ' On the captured path, this writes back Cap1 or 0. On the automatic path,
                        ' it stores the capped base.
                        .Item("42").Total = mBaseFondoAhorro '02-12-2020
                        'AGREGA EL GASTO EXCENTO AACUMULAR
                        .Item("EX42").Total = .Item("42").Exento
                        'Si es AGUINALDO
                        If mPERIODO.TipoNomina = 6 Then
                            ' TipoNomina 6 clears 42 and EX42 entirely and skips the PSGR
                            ' contribution. In every other payroll type, PSGR grows by Total −
                            ' EX42.
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        Else
                            'PSGR
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                        End If

                        'Fondo ahorro sin fondo ahorro
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Looks up the worker's extra data row by key in gdtDATOsEXTRAS,
                            ' doubling quotes so the filter stays valid. Only the first match is
                            ' read, and a DBNull flag counts as False.
                            Dim mDatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim mCompetenciaEjecutiva As Boolean = False
                            If mDatosExtras.Length > 0 Then
                                mCompetenciaEjecutiva = IIf(Not IsDBNull(mDatosExtras(0)("COMP_EJECUTIVA")), mDatosExtras(0)("COMP_EJECUTIVA"), False)
                            End If
                            If mCompetenciaEjecutiva Then
                                ' For executives, the savings amount is taken out of a positive
                                ' concept 13, which can end below zero. Concept 13 is then treated
                                ' as fully taxed.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 42A uses the first nonzero captured value in the order Cap1, Cap2, Cap3, and 0 if all are
    ''' zero. When not captured, it keeps its existing Total. Exento and Gravado are both zeroed
    ''' regardless of Total, and nothing is added to PGR1 or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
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
    ''' Gasoline vouchers use concept 43, which p_43_LiquidacionFondoAhorroTrabajador also writes.
    ''' Whichever of the two runs last decides 43.Total. The amount is added to PGR1 and fully
    ''' taxed.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                '2.2.3 Todos Exentos
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The worker refund 44 uses the first nonzero captured value. When not captured, it copies the
    ''' balance of "54" from mSALDOS if present, and otherwise keeps its Total. Exento and Gravado
    ''' are both left at zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        'DEVOLUCION EN NOMINA
        Dim mMANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("44")
            With mCONCEPTO
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The company refund 44A mirrors 44 but falls back to the balance of "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        'DEVOLUCION DE EMPRESA
        Dim mMANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("44A")
            With mCONCEPTO
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The worker liquidation writes concept 43 and does not set Exento or Gravado. When not
    ''' captured, it is the yearly accumulation of 54 minus half of the 71 total. For example, 5000
    ''' − 800 / 2 = 4600.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    '(AcumuladoANUal(54)-S71)
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured path follows the same Cap1, Cap2, Cap3 priority and writes concept 43A without
    ''' Exento or Gravado. For example, 54A accumulated at 6000 and 71 at 800 give 5600.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            ' Uses the worker-side formula on the company's accumulation 54A.
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    '(AcumuladoANUal(54A)-S71)
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 44Z combines the worker and company refunds with concept 28. It must run after p_44 and
    ''' p_44A, because it reads their totals and then sets them to zero so they are paid only
    ''' through 44Z.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other captured concepts, when Cap1 to Cap3 are all zero this leaves
                ' the existing 44Z Total untouched.
                If .Item("44Z").Capturado Then
                    If Not .Item("44Z").Cap1 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf Not .Item("44Z").Cap2 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf Not .Item("44Z").Cap3 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 1200 + 1500 + 300 = 3000.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                '2.2.3 Todos Exentos
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Grocery vouchers 45 use two limits. The payment is capped at 30 daily values, and the exempt
    ''' part is limited to the monthly allowance minus EX49 already used this month, floored at 0.
    ''' The exempt amount is written to 49 and EX49, and the taxable part to PSGR. When the amount
    ''' is 0 or less, nothing is written, so 45, 49 and EX49 keep their prior values.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            'DEFINE IMPORTES SALARIO MINIMO ZONA A
            Dim VALOR_DIARIO_UMA, LIMITE_MENSUAL_MINIMOS_A As Double
            'tOTAL, EXENTO GRAVADO
            Dim LIMITE_MENSUAL, mTOTAL, mTOTALEXENTO As Double

            With mPERIODO
                With mTRABAJADOR
                    'SALARIO MINIMO O UMA
                    'V2.2.3.33 se aplica UMA_Diario
                    VALOR_DIARIO_UMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    'V2.2.3.33 se aplica UMA_Diario
                    Dim IMPORTE_DEL_UMA = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'CALCULOS PARA DEFINIR LA "LIMITE_MENSUAL" 30 DíAS
                    LIMITE_MENSUAL_MINIMOS_A = (VALOR_DIARIO_UMA) * 30
                    LIMITE_MENSUAL = (IMPORTE_DEL_UMA) * 30

                    'QUITA LO USADO EN EL MISMO MES EN OTRAS NOMINAS
                    LIMITE_MENSUAL -= mANUALES("EX49").AcumuladoMensual 'GASTO EXCENTO MENSUAL 

                    'SI CAPTURAN UN IMPORTE LO PAGARA COMO LO CAPTURARON
                    LIMITE_MENSUAL = IIf(LIMITE_MENSUAL <= 0, 0, LIMITE_MENSUAL) 'SI SE DIO DE ALTA A MITAD DEL AÑO

                    ' A captured Cap1 is paid exactly as captured, without the 30-day payment cap.
                    ' Only its exempt part is limited.
                    If mCONCEPTOS("45").Capturado Then   'V2.2.3.55 Se acaba de agregar pq no lo dejaba capturar.
                        mTOTAL = mCONCEPTOS("45").Cap1
                        'SI LO QUE HAY POR PAGAR ES MENOR A LO QUE SE PUEDE PAGAR EXENTO
                        If mTOTAL > LIMITE_MENSUAL Then
                            mTOTALEXENTO = LIMITE_MENSUAL
                        Else
                            mTOTALEXENTO = mTOTAL
                        End If
                    Else
                        ' Without a capture, an amount is produced only when the period category
                        ' starts with "S". Other periods leave mTOTAL at 0 and write nothing.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            ' The variable is reused to hold the monthly voucher parameter chosen
                            ' by CategoriaFactor. The payment cap was already computed from the
                            ' earlier value, so it is unaffected.
                            VALOR_DIARIO_UMA = IIf(mTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)
                            ' The weekly share is the monthly amount × 7 / 30. For example, 1500
                            ' gives 350, which is then cut to LIMITE_MENSUAL_MINIMOS_A if it is
                            ' higher.
                            mTOTAL = (VALOR_DIARIO_UMA / 30) * 7
                            If mTOTAL > LIMITE_MENSUAL_MINIMOS_A Then
                                mTOTAL = LIMITE_MENSUAL_MINIMOS_A
                            End If
                            'SI LO QUE HAY POR PAGAR ES MENOR A LO QUE SE PUEDE PAGAR EXENTO
                            If mTOTAL > LIMITE_MENSUAL Then
                                mTOTALEXENTO = LIMITE_MENSUAL
                            Else
                                mTOTALEXENTO = mTOTAL
                            End If
                        End If
                    End If
                    If mTOTAL > 0 Then
                        ' Gravado of 45 is not set here. The taxable part only reaches PSGR as
                        ' Total − Exento.
                        mCONCEPTOS("45").Total = mTOTAL
                        mCONCEPTOS("45").Exento = mTOTALEXENTO
                        'AGREGA ADEUDO POR LO PAGADO
                        mCONCEPTOS("49").Total = mTOTALEXENTO
                        'AGREGA EL GASTO EXCENTO PARA EL MES EN PERIODOS CONTEXTO
                        mCONCEPTOS("EX49").Total = mTOTALEXENTO
                        mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key to identify which worker failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
