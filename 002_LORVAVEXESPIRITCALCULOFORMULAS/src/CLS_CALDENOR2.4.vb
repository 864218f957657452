' These functions compute one payroll concept each for a single worker and period. Each writes its
' results into the shared mCONCEPTOS collection, keyed by concept code. A captured (manually
' entered) value usually overrides the rule-based amount. Otherwise the amount comes from company,
' branch, department or job keys, other concepts, balances or global parameters, and is then split
' into Exento and Gravado. Several functions read or overwrite concepts set by others (40B, PGR1,
' EX44, 44, 44A, 28, 13), so call order matters; p_44Z_LIQFAEMPTRAB_ must run after p_44 and
' p_44A. Each function catches every exception and shows it in a message box, leaving any writes
' already made in place.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.ENTIDADES
Imports MINETRALOGIC.v5
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CALDENOR2
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Sets concept 41A, adds a fixed bonus by job key, then copies the result to 53E and adds it
    ''' to PGR1. The bonus is added to whatever Total already holds, whether or not the concept was
    ''' captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                ' A captured Cap2 takes priority; Cap1 is used only when Cap2 is zero.
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                With mTRABAJADOR
                    ' The bonus applies only for company 012 on the period that closes the month.
                    ' The job code is the three characters from position 5 of the trimmed job key.
                    ' For example, "ABCD610X" yields "610", which adds 150.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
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
                End With

                ' 53E receives the final 41A amount including any bonus, and PGR1 accumulates it.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total


                ' 41A is fully taxable: Exento is zero and Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets concept 41B from Cap1 when captured. Otherwise, only company 005 with branch 005 copies
    ''' 40B.Cap1; any other worker keeps the Total 41B already held. Unlike 41A, the amount is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If


                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 41C and mirrors the same amount into 40B, with both fully taxable. The
    ''' result is added to PGR1 in both branches.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mDIF As Double
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' When captured, Cap1 acts as a multiplier of the daily wage. For example,
                    ' Cap1 = 2 and SueldoDiario = 300 gives 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    With mTRABAJADOR
                        ' The automatic amount applies only to company 002 with CategoriaFactor
                        ' "S", worker type SNA or SPA, and department 304 or 1022. Other workers
                        ' keep their existing 41C and 40B values.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" _
                        And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") _
                        And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' Pays one daily wage only when DAUS equals DIASO and DIASR is zero.
                            ' For example, with DAUS 15, DIASO 15 and DIASR 0, a wage of 300 is
                            ' paid; with DAUS 15 and DIASO 14, the difference is 1 and the amount
                            ' drops to 0.
                            mDIF = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If mDIF <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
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
    ''' Sets concept 41D from Cap1 only when captured, adds it to PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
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
    ''' Same flow as 41D for concept 41E: captured Cap1, a PGR1 contribution, and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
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
    ''' Computes the savings-fund concept 42. It fills its exempt part into EX42 and its taxable
    ''' part into PSGR, and may reduce concept 13. MOD_CALCULO "F" switches to the settlement
    ''' (finiquito) handling.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim r_presultado As Double
        Dim mBASE_SBC, mBaseExento As Double
        Dim mDIAS_MES As Integer
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The AplicaUma flag ("SI") chooses between the UMA and the minimum wage
                        ' for the cap. Exento_UMA makes the same choice for the exempt limit.
                        Dim mSALARIO_MINIMO As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mSALARIO_MINIMO_EXE As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mVacacionesDev As Double
                        mVacacionesDev = .Item("DVAC").Total
                        ' In "F" mode, vacation days from DVAC are excluded from both the cap and
                        ' the day count.
                        If MOD_CALCULO = "F" Then mVacacionesDev = 0
                        'Asignacion del Total del Fondo Ahorro

                        mBASE_SBC = (((mSALARIO_MINIMO * 30) * 10) * 0.13)
                        ' The monthly cap is reference × 30 × 10 × 0.13, which is 39 times the
                        ' daily reference. It is then prorated per day. For example, a reference
                        ' of 100 gives 3900 per month and 130 per day; over 15 counted days the
                        ' cap is 1950.
                        mBASE_SBC = (mBASE_SBC / 30) * (.Item("DNOM").Total + mVacacionesDev + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The monthly exempt limit uses the same 39× formula, minus the EX42
                        ' already accumulated this month, and is floored at zero.
                        mBaseExento = (((mSALARIO_MINIMO_EXE * 30) * 10) * 0.13)
                        mBaseExento -= mANUALES("EX42").AcumuladoMensual
                        mBaseExento = IIf(mBaseExento <= 0, 0, mBaseExento)

                        mDIAS_MES = mPERIODO.Dias


                        ' A captured amount is taken as Cap1 (or zero if Cap1 is zero) and treated
                        ' entirely as exempt. Neither the cap nor the exempt limit is applied to
                        ' it.
                        If .Item("42").Capturado Then
                            If .Item("42").Cap1 <> 0 Then
                                .Item("42").Total = .Item("42").Cap1

                                r_presultado = .Item("42").Total

                            Else
                                r_presultado = 0
                                .Item("42").Total = r_presultado
                            End If


                            ' In settlement mode, a concept not flagged IsFiniquito is wiped and
                            ' uncaptured so nothing is paid.
                            If MOD_CALCULO = "F" And .Item("42").IsFiniquito = 0 Then
                                r_presultado = 0
                                .Item("42").Cap1 = r_presultado
                                .Item("42").Cap2 = r_presultado
                                .Item("42").Cap3 = r_presultado
                                .Item("42").Total = r_presultado
                                .Item("42").Capturado = False
                            End If

                            .Item("42").Exento = r_presultado
                        Else
                            ' Departments and job keys listed in the comma-delimited parameters
                            ' get no fund. The key is wrapped in commas so "30" cannot match
                            ' inside "304". Exiting here also skips PSGR, EX42 and the concept 13
                            ' adjustment.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 OrElse InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                Exit Function
                            End If
                            Dim mTOT_DAH_TRABA As Double
                            Dim mVACACIONES_AUSENTISMO As Double
                            Dim mDIF_DIAS As Double

                            mTOT_DAH_TRABA = .Item("DVIG").Total + mVacacionesDev + .Item("SEPD").Total + .Item("DPEND").Total
                            mVACACIONES_AUSENTISMO = mVacacionesDev + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDIF_DIAS = .Item("DAUS").Total - .Item("DIASO").Total

                            ' Counted days are DVIG plus vacation, DIASC, DPEND and SEPD, minus
                            ' the DAUS−DIASO difference. For example, DVIG 15, DVAC 2, DAUS 3 and
                            ' DIASO 1 give 15 + 2 − 2 = 15. A negative result becomes zero.
                            mTOT_DAH_TRABA = .Item("DVIG").Total + mVACACIONES_AUSENTISMO - mDIF_DIAS
                            If mTOT_DAH_TRABA <= 0 Then mTOT_DAH_TRABA = 0

                            Dim PORC_FONDO As Double
                            ' Worker types starting with "S" use FondoAhorroSp; all others use
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORC_FONDO = gPARAMS02.FondoAhorroSp
                            Else
                                PORC_FONDO = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, a daily wage of 300 × 15 days × 0.13 gives 585.
                            r_presultado = (mTRABAJADOR.SueldoDiario * mTOT_DAH_TRABA) * PORC_FONDO

                            ' Cap1 keeps the day count used, not a money amount.
                            .Item("42").Cap1 = mTOT_DAH_TRABA
                            .Item("42").Total = r_presultado
                            If MOD_CALCULO = "F" And .Item("42").IsFiniquito = 0 Then
                                r_presultado = 0
                                .Item("42").Cap1 = r_presultado
                                .Item("42").Cap2 = r_presultado
                                .Item("42").Cap3 = r_presultado
                                .Item("42").Total = r_presultado
                                .Item("42").Capturado = False
                            End If
                            ' The payment is limited to the prorated cap. With the figures above,
                            ' 585 stays below 1950 and is unchanged.
                            If r_presultado > mBASE_SBC Then r_presultado = mBASE_SBC


                            ' The exempt part is the smaller of the payment and the remaining
                            ' monthly exempt limit.
                            If r_presultado > mBaseExento Then
                                .Item("42").Exento = mBaseExento
                            Else
                                .Item("42").Exento = r_presultado
                            End If

                        End If
                        ' The final Total is overwritten with the capped amount, so the capped
                        ' value is what is paid.
                        .Item("42").Total = r_presultado
                        .Item("EX42").Total = .Item("42").Exento

                        .Item("PSGR").Total = 0
                        ' PSGR holds the taxable remainder, Total minus the exempt part.
                        .Item("PSGR").Total = .Item("42").Total - .Item("EX42").Total
                        ' Payroll type 6 zeroes concept 42 and EX42. Because PSGR was already
                        ' computed above, it keeps its value.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        Dim rowDATOS() As DataRow
                        Dim IsDatos As Boolean

                        ' Looks up the worker's extra-data row. The first matching row's
                        ' COMP_EJECUTIVA flag decides the adjustment; a missing row or DBNull
                        ' counts as false.
                        rowDATOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")


                        IsDatos = False
                        If rowDATOS.Length > 0 Then
                            IsDatos = IIf(IsDBNull(rowDATOS(0)("COMP_EJECUTIVA")) = False, rowDATOS(0)("COMP_EJECUTIVA"), False)
                        End If

                        If IsDatos = True Then
                            ' For flagged workers with a positive concept 13, the fund amount is
                            ' subtracted from 13, and 13 becomes fully taxable.
                            If .Item("13").Total > 0 Then
                                .Item("13").Total -= .Item("42").Total
                                .Item("13").Exento = 0
                                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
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
    ''' Sets fund interest 42A from the first non-zero of Cap1, Cap2 and Cap3 when captured. When
    ''' not captured, Total is left as it was. Exento and Gravado are both zeroed in every case.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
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

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 43 from Cap1 when captured, adds it to PGR1 and marks it fully taxable. This
    ''' overload takes only the worker, period and concepts.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("43").Capturado = True Then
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
    ''' Pays concept 44 from the first non-zero capture, or from the balance under key 54. The
    ''' balance amount is fully exempt and added to EX44; the captured branch leaves Exento, Gravado
    ''' and EX44 untouched.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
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
                    ' With no balance 54, the concept keeps its prior values.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as p_44 for concept 44A, using balance 54A. It adds into the same EX44 total.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44A")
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
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept 43 from the first non-zero capture. Otherwise it takes 54's annual
    ''' accumulation minus half of 71's total, since the division binds before the subtraction. For
    ''' example, 10000 − 2000 / 2 gives 9000.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same formula as above, written into concept 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, unless 44Z was captured. A capture with all three values
    ''' zero keeps the existing Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The sum uses the 44 and 44A totals, so p_44 and p_44A must already have run.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are zeroed in both branches, so only 44Z carries the amount
                ' afterwards. EX44 is not reset.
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
