' Computes a group of payroll concepts for one worker and period. Each method reads the concept
' collection's captured values (Capturado, Cap1 to Cap3), worker and period data and the global
' gPARAMS02 parameters, then writes Total, Exento and Gravado back into the same collection. The
' collection is shared state: several methods add into running totals such as PGR1, EXEN and EX44
' with +=, and others read Totals produced earlier, so calling order matters. For example, 44Z
' sums 44, 44A and 28 and then zeroes them. Day concepts such as DVIG, DAUS and DIASO must already
' hold values when the fund and voucher formulas read them. Each method catches its own exceptions
' and only shows a message box, and none returns a value, so results travel only through the
' concepts and a run continues after a failure with whatever partial values were written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MINETRA

Partial Public Class CLS_CRYSTAL_SYMERIO : Implements I_FORMULARIO

    '41C
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' On the captured path Cap1 is a number of days paid at SueldoDiario, so Cap1
                    ' = 2 with SueldoDiario 300 gives 600. The same amount is copied into 40B as
                    ' fully taxed, leaving 41C and 40B equal.
                    If mCONCEPTOS("41C").Capturado Then
                        mCONCEPTOS("41C").Total = mCONCEPTOS("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                        mCONCEPTOS("40B").Exento = 0
                        mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                    Else
                        Dim mDif As Double
                        ' The automatic amount applies only when all four worker tests pass. For
                        ' any other worker, 41C and 40B keep whatever Total they already held, and
                        ' that value is still added into PGR1 below.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            'VENTAS
                            'PRODUCCION
                            mCONCEPTOS("41C").Total = .SueldoDiario
                            ' The day of SueldoDiario is forfeited entirely when DAUS and DIASO
                            ' differ in either direction or when DIASR is nonzero. For example,
                            ' DAUS 1 and DIASO 0 give mDif 1 and a zero premium.
                            mDif = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                            If mDif <> 0 Or mCONCEPTOS("DIASR").Total <> 0 Then
                                mCONCEPTOS("41C").Total = 0
                            End If
                            mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                            mCONCEPTOS("40B").Exento = 0
                            mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                        End If
                    End If
                End With

                ' PGR1 is accumulated rather than assigned, so each call adds the 41C Total to it
                ' again. 41C itself always ends up fully taxed with Exento 0.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            ' Errors are only reported in a message box; execution continues and any fields
            ' already written keep their partial values.
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function

    '41D
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When not captured, 41D keeps the Total it already had, and that value is still
                ' added to PGR1 and treated as fully taxed.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                mCONCEPTOS("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try

    End Function

    '41E
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Same rule as 41D: Cap1 replaces Total only when captured, and the resulting
                ' Total is added to PGR1 as fully taxed.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                mCONCEPTOS("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try

    End Function

    '42
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal MOD_CALCULO As String)

        Dim mDiasCotizados As Double
        Dim mDiasAFAplicar As Double = 0
        Dim mDiasAusentismos As Double = 0
        Dim mCapturado As Boolean
        'Fecha: 03 / Enero / 2012
        'Motivo : Faltaba agregar el sub proceso de FINIQUITO, ya que se respetan las
        '         formulas predeterminadas para el calculo de ayuda en el finiquito.
        'Margen de error: Proceso FINIQUITO

        Dim mSueldoDiario As Double
        ' mFAMensual carries the amount through both paths into the common block at the end.
        ' mFAMaximo is the ceiling, and it limits only the uncaptured path.
        Dim mFAMensual As Double
        Dim mFAMaximo As Double

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' The ceiling is built from the zone minimum wage rather than the worker's
                        ' salary. The contribution itself later uses mTRABAJADOR.SueldoDiario.
                        mSueldoDiario = gPARAMS02.SalarioMinimoZona

                        Dim mDVAC As Double
                        mDVAC = .Item("DVAC").Total
                        ' In settlement mode (MOD_CALCULO "F") DVAC is dropped from both the
                        ' ceiling days and the contribution days.
                        If MOD_CALCULO = "F" Then
                            ' FINIQUITO
                            mDVAC = 0
                        End If

                        '**************************************************************************
                        'Calcular Fondo de Ahorro Maximo SM * 30 DIAS * 10 MESES * 13%
                        '**************************************************************************
                        mFAMaximo = mSueldoDiario * 30 * 10 * 0.13
                        ' The ceiling becomes a daily rate times the period days. With a minimum
                        ' of 100, 100*30*10*0.13 = 3900, and 3900/30 = 130 per day, so 15 days
                        ' summed from DNOM, DVAC, SEPD, DPEND and DIASO give a ceiling of 1950.
                        mFAMaximo = mFAMaximo / 30 * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)


                        Dim mDiasMes As Integer = mPERIODO.Dias
                        ' On the captured path a nonzero Cap1 is taken as the amount, otherwise
                        ' the amount is 0. This path is not limited by mFAMaximo.
                        If mCONCEPTOS.Item("42").Capturado Then

                            'a modo de que a la 30 y 55 tb se les calcule, 

                            'si el empleado no tiene faltas en el periodo se le dejara al manual
                            '20/10/2011
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then

                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mFAMensual = mCONCEPTOS.Item("42").Total
                            Else
                                mFAMensual = 0
                                mCONCEPTOS.Item("42").Total = mFAMensual
                            End If

                            ' In settlement mode the concept is cleared and its Capturado flag
                            ' reset unless IsFiniquito is nonzero, so the amount survives a
                            ' settlement only when the concept is marked for it.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                mFAMensual = 0
                                mCONCEPTOS.Item("42").Cap1 = mFAMensual
                                mCONCEPTOS.Item("42").Cap2 = mFAMensual
                                mCONCEPTOS.Item("42").Cap3 = mFAMensual
                                mCONCEPTOS.Item("42").Total = mFAMensual
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            'El calculo del exento y gravado
                            .Item("42").Exento = (mFAMensual)
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                        Else

                            'CHECAR SI PAGA FONDO DE AHORRO POR DEPARTAMENTO
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                Exit Function
                            End If

                            'CHECAR SI PAGA FONDO DE AHORRO POR PUESTO
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                Exit Function
                            End If

                            mDiasCotizados = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                            mDiasAFAplicar = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDiasAusentismos = .Item("DAUS").Total - .Item("DIASO").Total

                            ' Contribution days are DVIG plus DVAC, DIASC, DPEND and SEPD, minus
                            ' the net of DAUS over DIASO, floored at 0. For example, DVIG 15 with
                            ' the others 0, DAUS 2 and DIASO 1 gives 14.
                            mDiasCotizados = .Item("DVIG").Total + mDiasAFAplicar - mDiasAusentismos
                            If mDiasCotizados <= 0 Then mDiasCotizados = 0

                            Dim mTasaFA As Double = 0

                            ' Only worker types whose first character is C get a rate. Any other
                            ' type leaves mTasaFA at 0 and therefore yields a zero contribution.
                            Select Case Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)
                                Case "C"
                                    mTasaFA = gPARAMS02.FondoAhorroCp
                            End Select

                            ' For example, SueldoDiario 500, 14 days and rate 0.13 give 910. Cap1
                            ' records the day count used, not an amount.
                            mFAMensual = mTRABAJADOR.SueldoDiario * mDiasCotizados * mTasaFA
                            mCONCEPTOS.Item("42").Cap1 = mDiasCotizados
                            mCONCEPTOS.Item("42").Total = mFAMensual

                            'Cuando el mod_calculo es Finiquito, el empleado no se le pagara FA
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                mFAMensual = 0
                                mCONCEPTOS.Item("42").Cap1 = mFAMensual
                                mCONCEPTOS.Item("42").Cap2 = mFAMensual
                                mCONCEPTOS.Item("42").Cap3 = mFAMensual
                                mCONCEPTOS.Item("42").Total = mFAMensual
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The cap is applied after the settlement check, so a zeroed
                            ' settlement stays 0. With the 1950 ceiling from the earlier example,
                            ' 910 passes unchanged.
                            If mFAMensual > mFAMaximo Then
                                mFAMensual = mFAMaximo
                            End If
                        End If

                        ' This is the common exit for both paths. The amount goes to 42 and EX42,
                        ' is added to the running EXEN total, and is fully exempt with Gravado 0.
                        .Item("42").Total = mFAMensual
                        .Item("EX42").Total = mFAMensual
                        mCONCEPTOS.Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = mFAMensual
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With

                    ' For payroll type 6, 42 and EX42 and their exempt and taxed parts are zeroed
                    ' after the common block has run.
                    If mPERIODO.TipoNomina = 6 Then
                        ' semanal
                        ' no se pagara nada..
                        mCONCEPTOS.Item("42").Total = 0
                        mCONCEPTOS.Item("EX42").Total = 0
                        mCONCEPTOS.Item("42").Exento = 0
                        mCONCEPTOS.Item("42").Gravado = 0

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function

    '42A
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Captured values come from the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero; when not captured, Total is left as it was. Exento and Gravado are both forced
            ' to 0, and nothing is added to PGR1.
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try

    End Function

    '43
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' p_43_LiquidacionFondoAhorroTrabajador also assigns the Total of concept 43, so
                ' the order in which the two run matters. Only this method adds 43 to PGR1.
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                mCONCEPTOS("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try

    End Function

    '44
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFAEspecial As Double

        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        ' On the captured path the amount is the first nonzero of Cap1, Cap2 and
                        ' Cap3, or 0. Exento, Gravado and EX44 are left unchanged on this path.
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
                            ' When not captured, GetFAEspecial is asked for the worker's amount
                            ' with flag "T"; p_44A passes "E". The result is fully exempt and is
                            ' also added to EX44.
                            mFAEspecial = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "T")

                            .Total = mFAEspecial
                            .Exento = mFAEspecial
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += mFAEspecial
                        End If
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    '44A
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFAEspecial As Double
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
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
                            ' Mirror of p_44 with flag "E". Both methods add into EX44, so when
                            ' neither is captured EX44 grows by both amounts.
                            mFAEspecial = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "E")
                            .Total = mFAEspecial
                            .Exento = mFAEspecial
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += mFAEspecial
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try

    End Function

    '43
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("43")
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
                    ' The uncaptured amount is the annual accumulation of 54 minus half of the 71
                    ' Total; for example, 10000 and 600 give 9700. Exento and Gravado are not set
                    ' here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    '43A
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("43A")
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
                    ' Same formula as the worker side, read from the same 54 and 71 concepts, so
                    ' both get equal amounts when neither is captured.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try

    End Function

    '44Z -> SUMA
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Unlike the other cascades, all three Cap values being zero leaves the existing
                ' Total in place instead of forcing 0.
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
                    ' Sum of 44, 44A and 28, for example 1200 + 1200 + 300 = 2700. This reads the
                    ' Totals left by p_44 and p_44A, so 44Z has to run after them and after 28 has
                    ' its value.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source concepts are zeroed on every path, so their amounts survive
                ' only inside 44Z. Running this method a second time would find them at 0 and sum
                ' nothing.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
                ' se agrego 18/10/2010 29/10/2010
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try

    End Function

    '45
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDiasAusentismos As Double
        Dim mImporteAusentismos As Double
        Dim mUMAEmpresaMes As Double
        Dim mUMAEmpresa As Double
        '20/08/2014 -ANTES, SE ESTABA USANDO FRACCIONAMIENTO POR EL DIA, 
        ' AUNQUE HAYA FALTAS
        'COMO LO ESTAN PIDIENDO Y PARA QUE AGARRE BENEF DE TODOS
        'LOS DIAS , EN VALE DESPENSA SE APLICARA ESTA FORMULA---------------DEBAJO

        Try
            With mPERIODO
                With mTRABAJADOR

                    With mCONCEPTOS
                        With mANUALES
                            'Calculo total de Dias
                            Dim mDiasMes As Double
                            Dim mDiasMesAcumulados As Double
                            Dim mDiasTotales As Double

                            ' Paid days are DVIG plus DVAC, SEPD and DPEND, minus the net of DAUS
                            ' over DIASO.
                            mDiasMes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            mDiasMes = mDiasMes - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                            ' A worker hired inside the period is counted instead by calendar days
                            ' from the hire date to the period end, inclusive, ignoring absences.
                            ' For example, a hire on the 10th with the period ending on the 15th
                            ' gives 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                mDiasMes = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            mDiasMesAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            mDiasMesAcumulados = mDiasMesAcumulados - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                            mDiasTotales = mDiasMes + mDiasMesAcumulados

                            Dim mDiasxMes As Integer
                            mDiasxMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            'Calcular Vales de Despensa Maximo 1 Uma por dia
                            '21/04/2014 - SE MULTIPLICA POR 1 SALARIO MINIMO
                            Dim mUMAMensual As Double
                            ' The ceiling below is the chosen daily value times 15 plus the DPEND
                            ' days, so 100 with DPEND 2 gives 1700. Aplica_Uma must be exactly
                            ' "SI" to use UMA_Diario; any other value falls back to
                            ' SalarioMinimoDf.
                            Dim mSMDistrito As Double
                            mSMDistrito = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'EL TOPE SERA DE 1 SM * 15 DIAS
                            mUMAMensual = mSMDistrito * (15 + (mCONCEPTOS.Item("DPEND").Total))

                            Dim mValesDespensa As Double = 0
                            Dim mFactor As Double
                            Dim mTasaVD As Double
                            'Fecha: 03 / Enero / 2012
                            'CAMPAÑA DE REDUCCION DE FALTAS
                            'Se agrego el año 2011 y la formula para calcular el calculo de VD
                            'de la categoria C.

                            'Fecha: 09 / Enero / 2012
                            'CAMPAÑA DE REDUCCION DE FALTAS
                            'Se agrego la condicion para pagar VD al trabajador.
                            'Nota: No se pagan VD por default (Configuracion: 123)
                            '      Si es el caso que existe una factura, se puede pagar (Configuracion:100)
                            If mCONCEPTOS.Item("45").Capturado Then
                                ' A captured concept uses Cap1 as the amount, or 0 when Cap1 is
                                ' zero.
                                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                                    mValesDespensa = mCONCEPTOS.Item("45").Cap1
                                Else
                                    mValesDespensa = 0
                                End If
                            Else
                                ' Category C is a percentage of salary per paid day. Category S is
                                ' a fixed monthly rate prorated over 30 days, so ValesDespensaSc
                                ' 900 and 15 days give 450. Any other category leaves the amount
                                ' at 0.
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    mTasaVD = gPARAMS02.ValesDespensaCp
                                    mValesDespensa = mTRABAJADOR.SueldoDiario * mDiasMes * mTasaVD
                                End If

                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    mTasaVD = gPARAMS02.ValesDespensaSc
                                    mValesDespensa = (mTasaVD / 30) * mDiasMes
                                End If
                            End If

                            ' The ceiling applies to captured and computed amounts alike.
                            If mValesDespensa > mUMAMensual Then mValesDespensa = mUMAMensual
                            mCONCEPTOS.Item("45").Total = mValesDespensa

                            Dim mDespensaEX As Double
                            ' Because Total was already capped, mDespensaEX equals Total here.
                            ' Concept 49 therefore receives the whole amount as exempt, and the
                            ' Gravado of 45 comes out 0.
                            mDespensaEX = IIf(mCONCEPTOS.Item("45").Total <= mUMAMensual, mCONCEPTOS.Item("45").Total, mUMAMensual)

                            'Fecha : 28 / Noviembre / 2011
                            'Motivo : Separar VD Exento / Gravado
                            'Solicitud: VALES DE DESPENSA PARTE EXENTA Y GRAVADA
                            mCONCEPTOS.Item("49").Total = mDespensaEX
                            mCONCEPTOS.Item("49").Exento = mDespensaEX
                            mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("49").Exento


                        End With

                    End With

                End With
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so that a failure can be traced to one
            ' employee.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    '45A
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO

                            ' Total is reset first, so a failure later in the method leaves 0
                            ' rather than a value left over from before.
                            mCONCEPTOS("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()

                            '04/ABRIL/2012
                            'NUEVO CALCULO. SE DEBE PAGAR EL 10% DEL SUELDO DIARIO
                            'DEL EMPLEADO POR CADA DIA LABORAL DESDE QU EL EMP CUMPLE UN AÑO ( 30.4 DIAS)
                            'POR LO QUE SI YA CUMPLIO ES POR QUE ESTA EN AGUINALDO

                            Dim mDiasxMes As Integer
                            mDiasxMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim mDiasActuales As Double
                            ' Current days use the same formula as p_45: DVIG, DVAC, SEPD and
                            ' DPEND, less the net of DAUS over DIASO.
                            mDiasActuales = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            mDiasActuales = mDiasActuales - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                            Dim mDiasAcumulados As Double
                            mDiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            mDiasAcumulados = mDiasAcumulados - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)

                            Dim mDiasTotales As Double
                            mDiasTotales = mDiasActuales + mDiasAcumulados

                            '24/03/2014 - SE MULTIPLICA POR 1 SALARIO MINIMO
                            Dim mSalarioMinimoMensual As Double
                            ' The cap is the result of GetSalarioMinimo_ times the current days.
                            ' Zero or negative days give a cap of 0 or less, and Total is then
                            ' forced down to that cap.
                            mSalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            Dim mTopeGravado As Double
                            mTopeGravado = mSalarioMinimoMensual * mDiasActuales
                            'SI SE ESTA CAPTURANDO PARA HABER PAGADO PERO PASO OTRO CONCEPTO
                            If mCONCEPTOS.Item("45A").Capturado Then
                                mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1
                            Else
                                ' The uncaptured amount is 10% of salary for the current days;
                                ' SueldoDiario 400 and 15 days give 600.
                                mCONCEPTOS.Item("45A").Total = (mTRABAJADOR.SueldoDiario * mDiasActuales) * 0.1
                            End If

                            ' The cap binds captured amounts too. The final Total is added to PGR1
                            ' and is fully taxed.
                            If mCONCEPTOS.Item("45A").Total > mTopeGravado Then mCONCEPTOS.Item("45A").Total = mTopeGravado
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                            mCONCEPTOS.Item("45A").Exento = 0
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)

        End Try

    End Function

    '46 SUBSIDIO POR INCAPACIDAD_
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Runs only when Subsidio_Incap is nonzero. Capturado is not checked; the
                    ' first nonzero Cap field decides which formula applies.
                    If gPARAMS02.Subsidio_Incap <> 0 Then

                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Cap1 counts days paid at 40% of salary (500 * 0.4 * 3 = 600), Cap2
                            ' counts days at full salary, and Cap3 is a direct amount. With all
                            ' three at zero, the previous Total stays.
                            mCONCEPTOS.Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        Else
                            If mCONCEPTOS.Item("46").Cap2 <> 0 Then
                                mCONCEPTOS.Item("46").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("46").Cap2
                            Else
                                If mCONCEPTOS.Item("46").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                                End If
                            End If
                        End If

                        ' Subsidio_Incap 1 makes the whole amount taxed; any other nonzero value
                        ' makes it exempt. This concept is not added to PGR1.
                        mCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total)
                        mCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0)

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try

    End Function

    '50 AJUSTE_SUELDOS NETOS
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The Cap fields are read regardless of Capturado, and the first nonzero of Cap1,
                ' Cap2 and Cap3 wins. With all three zero the existing Total is kept, and the
                ' result is added to PGR1 as fully taxed.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                Else
                    If .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    Else
                        If .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        End If
                    End If
                End If
                mCONCEPTOS("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try

    End Function

End Class
