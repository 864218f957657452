' Computes income items for one worker's payroll run by reading and writing entries of a concept
' collection keyed by code. Most methods take a manually captured value when the entry's Capturado
' flag is set, or otherwise derive the amount from day counters held in the same collection,
' monthly or annual accumulations in mANUALES, balances in mSALDOS and the global parameters in
' gPARAMS02. They then split Total into Exento and Gravado and add the taxable part to a running
' sum, PGR1 or PSGR. The methods share state only through these collections, so the order of calls
' matters: day counters such as DVIG must already be filled, and p_44Z must run after the entries
' it sums and then zeroes. Any exception is caught and shown in a message box, which leaves the
' collection partly updated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


#Region "CONCEPTOS DE PERCEPCIONES"
    ''' <summary>
    ''' When captured, Total is Cap1. Otherwise Total keeps whatever value it had on entry. The
    ''' whole amount is taxable, so Cap1 = 500 gives Total 500, Exento 0, Gravado 500, and PGR1
    ''' grows by 500.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    'APLICA AL MOMENTO DE FINIQUITAR S/N
                    'SALARIO DIARIO
                    'SALARIO DIARIO INTEGRADO
                    'CATEGORIA FACTOR
                    'TIPO DE TRABAJADOR

                    If .Item("41B").Capturado = True Then
                        .Item("41B").Total = .Item("41B").Cap1
                    Else
                        'POR AHORA NO ESTA PUESTO EN EL CONCEPTO POR AQUI SE PONDRA
                    End If

                    ' PGR1 is accumulated with += rather than assigned, and this runs whether or
                    ' not the concept was captured, so a second call in the same calculation would
                    ' add the amount again.
                    .Item("PGR1").Total += .Item("41B").Total
                    .Item("41B").Exento = 0
                    .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is treated as a count of days and is multiplied by the daily salary. For example, Cap1
    ''' = 2 with SueldoDiario 300 gives 600. The amount goes into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'APLICA AL MOMENTO DE FINIQUITAR S/N
                    'SALARIO DIARIO
                    'SALARIO DIARIO INTEGRADO
                    'CATEGORIA FACTOR
                    'TIPO DE TRABAJADOR

                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only on the captured path is the same amount copied into 40B as fully
                        ' taxable, so 40B always mirrors 41C after a capture and is left alone
                        ' otherwise.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    Else
                        'POR AHORA NO ESTA PUESTO EN EL CONCEPTO POR AQUI SE PONDRA
                    End If

                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same rule as 41B: a captured Cap1 becomes Total, the amount is fully taxable,
    ''' and it is added into PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'APLICA AL MOMENTO DE FINIQUITAR S/N
                'SALARIO DIARIO
                'SALARIO DIARIO INTEGRADO
                'CATEGORIA FACTOR
                'TIPO DE TRABAJADOR

                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                Else
                    'POR AHORA NO ESTA PUESTO EN EL CONCEPTO POR AQUI SE PONDRA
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
    ''' Follows the same captured-or-unchanged rule as 41B and 41D, with the full amount added to
    ''' PGR1 as taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'APLICA AL MOMENTO DE FINIQUITAR S/N
                'SALARIO DIARIO
                'SALARIO DIARIO INTEGRADO
                'CATEGORIA FACTOR
                'TIPO DE TRABAJADOR

                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                Else
                    'POR AHORA NO ESTA PUESTO EN EL CONCEPTO POR AQUI SE PONDRA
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
    ''' Computes the savings-fund amount for entry 42 and its exempt part, which is also written to
    ''' EX42, and adds only the taxable remainder to PSGR. MOD_CALCULO "F" marks a settlement run.
    ''' In that mode vacation days are ignored, and the concept is cleared unless the entry is
    ''' flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim mTotal As Double
        Dim mIngresosFondo As Double
        Dim mDiasAguinaldoAnterior As Double = 0
        Dim mLimiteFondoExentoGrav As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            'APLICA AL MOMENTO DE FINIQUITAR S/N
                            'SALARIO DIARIO
                            'SALARIO DIARIO INTEGRADO
                            'CATEGORIA FACTOR
                            'TIPO DE TRABAJADOR

                            Dim mLimiteFondoAhorro As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Exento_UMA is used as a boolean to choose which daily reference (UMA
                            ' or minimum wage) drives the exempt ceiling.
                            Dim mLimiteFReferencia As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' Vacation days combine DVAC, DVAA and SEPVA. A settlement run sets
                            ' them to zero, so they never reach the day count below.
                            Dim mDiasVacaciones As Double = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                            If MOD_CALCULO = "F" Then mDiasVacaciones = 0

                            ' This is the per-period cap, and it applies only on the computed
                            ' path. For example, with SecuenciasMes 4 the cap is 2000 / 4 = 500.
                            Dim mTopeFondoAhorro As Double = 2000 / mPERIODO.SecuenciasMes

                            'EXENTO GRAVAR DEL 10%
                            mLimiteFondoExentoGrav = mLimiteFReferencia * 30 * 10 * 0.13
                            ' The remaining exempt room is the reference × 30 × 10 × 0.13, minus
                            ' what EX42 has already accumulated this month. For example, a
                            ' reference of 100 gives 3900, and an accumulation of 1000 leaves
                            ' 2900.
                            mLimiteFondoExentoGrav = mLimiteFondoExentoGrav - mANUALES.Item("EX42").AcumuladoMensual

                            ' The room never goes negative, so once the monthly accumulation
                            ' exceeds the ceiling the exempt part is 0 and the whole amount
                            ' becomes taxable.
                            mLimiteFondoExentoGrav = IIf(mLimiteFondoExentoGrav <= 0, 0, mLimiteFondoExentoGrav)

                            Dim mDiasMes As Integer = mPERIODO.Dias

                            ' On the captured path the nonzero Cap1 is used directly as the fund
                            ' amount. No day count and no per-period cap are applied to it.
                            If mCONCEPTOS.Item("42").Capturado = True Then

                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then    'INDICAMOS EL PORCENTAJE
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    mIngresosFondo = mCONCEPTOS.Item("42").Total
                                Else
                                    mIngresosFondo = 0.0#
                                    mCONCEPTOS.Item("42").Total = mIngresosFondo
                                End If

                                ' In a settlement run an entry not flagged IsFiniquito is cleared
                                ' and marked as not captured, so the fund pays nothing and its
                                ' exempt part becomes 0.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    mIngresosFondo = 0.0#
                                    mCONCEPTOS.Item("42").Cap1 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Cap2 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Cap3 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Total = mIngresosFondo
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The exempt part is the smaller of the amount and the remaining
                                ' room. For example, an amount of 240 against a room of 2900 gives
                                ' an exempt part of 240; an amount of 3000 gives 2900.
                                If mIngresosFondo > mLimiteFondoExentoGrav Then
                                    .Item("42").Exento = mLimiteFondoExentoGrav
                                Else
                                    .Item("42").Exento = mIngresosFondo
                                End If

                            Else

                                ' The department and position lists are comma-delimited strings.
                                ' The key is wrapped in commas, so ",10," matches a list like
                                ' ",10,25," but "1" does not. A match jumps to L0, which leaves
                                ' entry 42 untouched and adds nothing to PSGR.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo L0
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo L0

                                'CONCEPTO NUEVO PARA TOMAR EN CUENTA SUELDOS PAGADOS POR VACACIONES PENDIENTES 22-09-2016
                                'ESTO SE AGREGO ADEMAS DEL QUERER CONSIDERAR EL CONCEPTO DIAS VACACIONES PENDIENTES QUE ES EL 86
                                'ASI MISMO A PARTIR DE ESTA FECHA SE CONSIDERAN TAMBIEN LAS INCAPACIDADES POR ENFERMEDAD

                                'DVIG = ASISTENCIA
                                'DAC  = VACACIONES
                                'SEPD = SEPTIMOS DIAS
                                'DPEND = DIAS PENDIENTES
                                'DIASC = DIAS COMPLEMENTO DE NOMINA (DEBIERAN DE ESTAR PARAMETRIZADOS COMO EL 30 EN AT Y EL 25 EN DB)
                                'DVAA   = VACACIONES PENDIENTES (PAGADAS)
                                'SEPVA  = SEPTIMOS DE VACACIONES PENDIENTES

                                mTotal = .Item("DVIG").Total + mDiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total

                                ' These are the paid days other than DVIG: vacations, DIASC, DPEND
                                ' and SEPD.
                                mDiasAguinaldoAnterior = mDiasVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                                'LA INCAPACIDAD NO DEBE PONERSE COMO MONTO SINO COMO DIAS PROPORCIONALES
                                Dim mTIncapacidad As Double = .Item("DAUS").Total + .Item("DINCAP").Total - .Item("DIASO").Total
                                ' Paid days are DVIG plus the other days, minus absences and
                                ' incapacities net of DIASO. For example, DVIG 12 + 5 other days −
                                ' DAUS 1 gives 16. A negative result is floored to 0 on the next
                                ' line.
                                mTotal = .Item("DVIG").Total + mDiasAguinaldoAnterior - mTIncapacidad
                                If mTotal <= 0 Then mTotal = 0

                                Dim mPorcFondoAhorro As Double
                                ' A worker type whose first letter is "S" uses FondoAhorroSp. Any
                                ' other value, including an empty one, uses FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then mPorcFondoAhorro = gPARAMS02.FondoAhorroSp Else mPorcFondoAhorro = gPARAMS02.FondoAhorroCp
                                ' The amount is the daily salary × paid days × the percentage. For
                                ' example, 300 × 16 × 0.05 = 240.
                                mIngresosFondo = mTRABAJADOR.SueldoDiario * mTotal * mPorcFondoAhorro


                                ' The settlement reset runs before the cap, so a cleared amount
                                ' stays 0 through the cap and the exempt split.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    mIngresosFondo = 0.0#
                                    mCONCEPTOS.Item("42").Cap1 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Cap2 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Cap3 = mIngresosFondo
                                    mCONCEPTOS.Item("42").Total = mIngresosFondo
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The computed amount is limited to the per-period cap. For
                                ' example, 600 is cut to 500 when SecuenciasMes is 4.
                                If mIngresosFondo > mTopeFondoAhorro Then mIngresosFondo = mTopeFondoAhorro

                                If mIngresosFondo > mLimiteFondoExentoGrav Then
                                    .Item("42").Exento = mLimiteFondoExentoGrav
                                Else
                                    .Item("42").Exento = mIngresosFondo
                                End If

                            End If

                            ' Cap1 is overwritten with the day count, and Total receives the final
                            ' amount.
                            .Item("42").Cap1 = mTotal
                            .Item("42").Total = mIngresosFondo

                            ' EX42 mirrors the exempt part. The remaining room above is reduced by
                            ' the monthly accumulation of EX42 read from mANUALES.
                            .Item("EX42").Total = .Item("42").Exento

                            ' Payroll type 6 zeroes the concept, and PSGR receives nothing from it.
                            ' Otherwise only the taxable part, total minus exempt, goes into PSGR;
                            ' Gravado of 42 is not set on this path.
                            If mPERIODO.TipoNomina = 6 Then
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0
                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            Else
                                .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' L0 is the target for the department and position exclusions, so control reaches the end of the
' function without touching entry 42.
L0:
    End Function

    ''' <summary>
    ''' When captured, Total takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
    ''' When not captured, Total is left as it was. Exento and Gravado are both set to 0, and
    ''' nothing is added to PGR1 or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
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

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same rule as 41B but on entry 43. The fund-liquidation method further down also
    ''' writes entry 43, so whichever runs later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'APLICA AL MOMENTO DE FINIQUITAR S/N
                'SALARIO DIARIO
                'SALARIO DIARIO INTEGRADO
                'CATEGORIA FACTOR
                'TIPO DE TRABAJADOR

                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                Else
                    'POR AHORA NO ESTA PUESTO EN EL CONCEPTO POR AQUI SE PONDRA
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
    ''' A captured value takes the first nonzero Cap field. Otherwise Total is the balance of code
    ''' 54 from mSALDOS, and when no such balance exists Total keeps its prior value. Exento and
    ''' Gravado are both zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44")
                    If .Capturado = True Then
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
                        If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
                    End If

                    .Exento = 0
                    .Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as the worker refund in entry 44, but reading the balance of code 54A into entry
    ''' 44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44A")
                    If .Capturado = True Then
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
                        If mSALDOS.Item("54A") IsNot Nothing Then .Total = mSALDOS.Item("54A").Saldo
                    End If

                    .Exento = 0
                    .Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, Total is the annual accumulation of 54 minus half of the Total of 71;
    ''' division binds before subtraction. For example, 10000 − 600 / 2 = 9700. Exento and Gravado
    ''' are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, this uses the same 54 and 71 figures as the worker method above, so both
    ''' entries get the same amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Combines entries 44, 44A and 28 into 44Z and then zeroes those three entries, so the
    ''' combined amount appears once. It must run after the methods that fill them. For example,
    ''' 5000 + 5000 + 300 gives 44Z = 10300, and the other three become 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    ' The chained single-line If has no final Else, so a captured entry whose Cap
                    ' fields are all zero keeps its prior Total instead of becoming 0.
                    If .Item("44Z").Cap1 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap1 Else If .Item("44Z").Cap2 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap2 Else If .Item("44Z").Cap3 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap3
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total() = 0
                .Item("44A").Total() = 0
                .Item("28").Total() = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) and their exempt part (49 and EX49), and adds the taxable
    ''' remainder to PSGR. Nothing happens in a period flagged IsMesInicio. When not captured, the
    ''' vouchers are paid only in the period flagged IsMesFin, prorated by the days accumulated over
    ''' the month.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            'APLICA AL MOMENTO DE FINIQUITAR S/N
                            'SALARIO DIARIO
                            'SALARIO DIARIO INTEGRADO
                            'CATEGORIA FACTOR
                            'TIPO DE TRABAJADOR


                            If mPERIODO.IsMesInicio = False Then


                                'DVIG = ASISTENCIA
                                'DVAC  = VACACIONES
                                'SEPD = SEPTIMOS DIAS
                                'DPEND = DIAS PENDIENTES
                                'DVAA   = VACACIONES PENDIENTES (PAGADAS)
                                'SEPVA  = SEPTIMOS DE VACACIONES PENDIENTES

                                'PARA EL CALCULO DE VALES DE DESPENSA EL FACTOR TOPE SON 30 DIAS
                                'A PARTIR DEL 2020 LAS DESPENSAS SE CALCULAN POR JORNADA REDUCIDA DONDE UNA INCAPACIDAD NO REDUCE UN FALTANTE

                                Dim mDiasAsistencia, mDiasCalculoDespensa As Double

                                ' These are this period's paid days. The monthly accumulations of
                                ' the same counters are added below to get the days for the whole
                                ' month.
                                mDiasAsistencia = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                                Dim mDiasEnElMes As Double
                                ' The proration divisor is 28 when the month has 4 payroll
                                ' sequences, and 35 for any other count.
                                If mPERIODO.SecuenciasMes = 4 Then
                                    mDiasEnElMes = 28
                                Else
                                    mDiasEnElMes = 35
                                End If

                                mDiasCalculoDespensa = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual

                                mDiasCalculoDespensa = mDiasAsistencia + mDiasCalculoDespensa

                                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim mSalarioMinimo As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim mLimiteDespensaExento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' mVDS starts as a ceiling on the payment, equal to the reference
                                ' × (15 + DPEND). For example, 100 × 15 = 1500. Further down it is
                                ' reused to hold the exempt amount.
                                Dim mVDS As Double = mSalarioMinimo * (15.0 + .Item("DPEND").Total)
                                Dim mVALESANNOPORCENT As Double = mLimiteDespensaExento * 30

                                ' The exempt room for the month is the reference × 30, minus what
                                ' EX49 has already accumulated, floored at 0. For example, 100 ×
                                ' 30 − 0 = 3000.
                                mVALESANNOPORCENT = mVALESANNOPORCENT - mANUALES.Item("EX49").AcumuladoMensual : mVALESANNOPORCENT = IIf(mVALESANNOPORCENT <= 0, 0, mVALESANNOPORCENT)

                                Dim mPagaDespensa As Double = 0
                                Dim mVdsFijo As Double
                                ' CategoriaFactor "C" selects the Cc fixed amount, and any other
                                ' value selects Sc.
                                mVdsFijo = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCc, gPARAMS02.ValesDespensaSc)

                                If .Item("45").Capturado = True Then
                                    mPagaDespensa = .Item("45").Cap1
                                    ' A captured Cap1 is paid as given, with no proration and no
                                    ' day ceiling. Its exempt part is the smaller of Cap1 and the
                                    ' room.
                                    If mPagaDespensa > mVALESANNOPORCENT Then mVDS = mVALESANNOPORCENT Else mVDS = mPagaDespensa
                                Else
                                    If mPERIODO.IsMesFin Then
                                        If mVdsFijo > 0 Then
                                            If mVdsFijo < mVALESANNOPORCENT Then mVALESANNOPORCENT = mVdsFijo
                                            ' Pay is the fixed amount prorated by days. For
                                            ' example, 1000 / 28 × 14 = 500. The result is then
                                            ' limited to the day ceiling.
                                            mPagaDespensa = mVdsFijo / mDiasEnElMes * mDiasCalculoDespensa
                                            If mPagaDespensa > mVDS Then mPagaDespensa = mVDS

                                            ' In this branch the exempt ceiling is the smaller of
                                            ' the fixed amount and the remaining monthly room
                                            ' computed above.
                                            If mPagaDespensa > mVALESANNOPORCENT Then mVDS = mVALESANNOPORCENT Else mVDS = mPagaDespensa
                                        End If
                                    End If
                                End If

                                ' Nothing is written when the payment is 0, so a period that is
                                ' not the month end and not captured leaves 45 and 49 as they
                                ' were.
                                If mPagaDespensa > 0 Then
                                    .Item("45").Total = mPagaDespensa
                                    .Item("49").Total = mVDS
                                    .Item("49").Exento = mVDS
                                    .Item("EX49").Total = mVDS

                                    ' PSGR gets only the taxable part. For example, a payment of
                                    ' 1000 with an exempt part of 1000 adds 0.
                                    .Item("PSGR").Total += .Item("45").Total - .Item("49").Exento
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's key, so a failure can be traced to one person.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
L0:
    End Function

    ''' <summary>
    ''' Limits the voucher complement (45A) to the reference × this period's net paid days, and
    ''' treats it as fully taxable in PGR1. Total is reset first, so when the concept is not
    ''' captured it ends as 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            'APLICA AL MOMENTO DE FINIQUITAR S/N
                            'SALARIO DIARIO
                            'SALARIO DIARIO INTEGRADO
                            'CATEGORIA FACTOR
                            'TIPO DE TRABAJADOR

                            .Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()

                            Dim mDiasAsistencia, mDiasCalculoDespensa As Double

                            Dim mSemanas As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            mDiasAsistencia = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                            ' Absences net of DIASO are taken off this period's paid days. For
                            ' example, 14 days with DAUS 1 leaves 13.
                            mDiasAsistencia = mDiasAsistencia - (.Item("DAUS").Total - .Item("DIASO").Total)

                            mDiasCalculoDespensa = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
                            mDiasCalculoDespensa = mDiasCalculoDespensa - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)
                            Dim mDiasReaPagados As Double = mDiasAsistencia + mDiasCalculoDespensa

                            Dim mSalarioMinimo As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The ceiling is the reference times those days. For example, 100 × 13
                            ' = 1300, and it is floored at 0 on the next line.
                            Dim mValeVerdadero As Double = mSalarioMinimo * mDiasAsistencia

                            If mValeVerdadero < 0 Then mValeVerdadero = 0

                            If .Item("45A").Capturado Then
                                .Item("45A").Total = .Item("45A").Cap1
                            End If

                            ' A captured value above the ceiling is cut down to it. For example,
                            ' Cap1 = 1500 becomes 1300.
                            If .Item("45A").Total > mValeVerdadero Then .Item("45A").Total = mValeVerdadero

                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does nothing when Subsidio_Incap is 0, and it ignores the Capturado flag. Cap1 counts days
    ''' at 40% of the daily salary, so 300 × 0.4 × 3 = 360. Cap2 counts days at the full salary, and
    ''' Cap3 is a direct amount. If all three are zero, Total is unchanged. The amount is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If .Item("46").Cap1 <> 0 Then       'EN VALOR ABSOLUTO
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then   'EN VALOR RELATIVO
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario) * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then   'EN VALOR RELATIVO
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' A setting of 1 makes the amount fully taxable and 2 makes it fully
                        ' exempt. Any other nonzero setting leaves the existing split as it was.
                        If gPARAMS02.Subsidio_Incap = 1 Then    'GRAVABLE
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then    'EXENTO
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' No capture flag is checked. Total takes the first nonzero Cap field and is otherwise left
    ''' unchanged. The amount is added to PGR1 as fully taxable, so a negative capture lowers PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function
#End Region

End Class
