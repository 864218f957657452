' Computes payroll concept amounts for one worker and period: savings fund contribution (42), its
' interest (42A), refunds (44, 44A) and settlements (43, 43A), concept 45 with its exempt cap,
' concept 46, adjustment 50, and the tax withholding split into 51 (amount to withhold) and 51A
' (negative balance) by three alternative methods plus an informative figure (51B). No method
' returns a value; each reads and writes entries of the concept collection keyed by short codes,
' and that collection is the state they share. Methods 45 and 50 add their taxable parts to
' "PGR1", which the 51 methods read as the taxable base, so those must run first; 42 and 45 add to
' the running exempt total "EXEN". A manually captured value, with Cap1, Cap2 and Cap3 tried in
' that order, generally replaces the computed figure. Each method catches its own exceptions and
' shows them in a message box, so the run continues and anything already written stays.
Option Strict Off
Option Explicit On

Imports CALCULO = LORVAVEX.ESPIRIT.CALCULO
Imports ESPIRIT = LORVAVEX.ESPIRIT

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 42. A captured entry uses Cap1 alone, or zero, and leaves Exento, Gravado and
    ''' EXEN untouched. Otherwise the contribution is the daily salary times a percentage factor,
    ''' limited by a cap built from the minimum wage. Amounts from concepts 05 and 14 are then added
    ''' at the same factor, and the whole result is marked exempt.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
            End With
            With mTRABAJADOR
            End With

#Region "VARIABLES"
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim iDIAS As Integer
            Dim mDIAS As Integer

            Dim mFondo As Double
            Dim mFactor As Double
            Dim mSALARIOS As Double
            Dim MCEDULAS As Double

            Dim SALARIO_MINIMO As Double
            Dim MINIMO_PAGO_INFONAVIT As Double

#End Region

            With mTRABAJADOR

                ' Only Cap1 is checked here, unlike the Cap1/Cap2/Cap3 chain used by the other
                ' concepts in this file.
                If mCONCEPTOS("42").Capturado Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    Else
                        mCONCEPTOS("42").Total = 0
                    End If
                Else
                    '--- SALARIO MINIMO GENERAL O DE LA FRONTERA X 30.4166 DIAS= INFONAVIT
                    SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: a minimum wage of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158,
                    ' which the halving below turns into a cap of 1977.079 per period.
                    MINIMO_PAGO_INFONAVIT = SALARIO_MINIMO * 30.4166 * 10 * 0.13 ' 13 %


                    MINIMO_PAGO_INFONAVIT /= 2

                    iDIAS = mPERIODO.Dias
                    ' mDIAS counts the days actually credited through the DVIG, DIAS and DPXP
                    ' concepts. It can be lower than iDIAS, the period's nominal length, and the
                    ' amount is paid on mDIAS.
                    mDIAS = (oCONCEPTOS("DVIG").Total + oCONCEPTOS("DIAS").Total + oCONCEPTOS("DPXP").Total)

                    '--- %  DE APORTACION
                    If .TipoTrabajador.Trim = "SA" Or .TipoTrabajador.Trim = "SB" Then
                        ' The Trim calls let padded type codes such as "SA " still select the
                        ' FondoAhorroSp factor. Any other type gets FondoAhorroCp.
                        mFactor = gPARAMS02.FondoAhorroSp
                    Else
                        mFactor = gPARAMS02.FondoAhorroCp
                    End If

                    '--- PARA EL PERIODO
                    mFondo = (.SueldoDiario * iDIAS) * mFactor

                    ' Example: a daily salary of 500, 15 period days and a factor of 0.13 give
                    ' 975, which is under a 1977.079 cap. With 14 credited days the fund is then
                    ' 500 × 0.13 × 14 = 910.
                    If mFondo <= MINIMO_PAGO_INFONAVIT Then
                        mFondo = (.SueldoDiario * mFactor) * mDIAS
                    Else
                        ' Over the cap, the cap is spread evenly over the period's days and paid
                        ' only for the credited days. For example, 1977.079 / 15 × 14 ≈ 1845.27.
                        mFondo = (MINIMO_PAGO_INFONAVIT / iDIAS) * mDIAS
                    End If
                    '--- APORTACION X %
                    If oCONCEPTOS("05").Total >= 0 Then
                        MCEDULAS = oCONCEPTOS("05").Total * mFactor
                        If MCEDULAS > MINIMO_PAGO_INFONAVIT Then
                            MCEDULAS = (MINIMO_PAGO_INFONAVIT / iDIAS) * (oCONCEPTOS("05").Total / .SueldoDiario)
                        End If
                    End If

                    If oCONCEPTOS("14").Total <> 0 Then
                        mSALARIOS = oCONCEPTOS("14").Total * mFactor
                    End If

                    mFondo += MCEDULAS
                    mFondo += mSALARIOS

                    ' In this branch Exento equals Total, so Gravado always comes out as zero.
                    ' EXEN is accumulated with +=, so each call adds the amount again.
                    oCONCEPTOS("42").Total = mFondo

                    oCONCEPTOS("EX42").Total = mFondo
                    oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX42").Total

                    oCONCEPTOS("42").Exento = mFondo
                    oCONCEPTOS("42").Gravado = oCONCEPTOS("42").Total - oCONCEPTOS("42").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 42A only from a captured value (Cap1, then Cap2, then Cap3, else zero). When it
    ''' is not captured, the existing Total is kept. In every case the full total is marked exempt
    ''' and Gravado becomes zero.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '--- 42A Intereses Aport Fondo De Ahorro Al Trab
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
                .Exento = .Total
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ' Devolucion Fondo Ahorro Trabajador
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets concept 44 from captured values. Without a capture it uses the balance of the "54"
        ' entry in the balances collection, if that entry exists; otherwise Total keeps its
        ' previous value. The full amount is exempt.
        Try
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")


            With oCONCEPTO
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
                    If Not (mSALDOS("54") Is Nothing) Then .Total = mSALDOS("54").Saldo
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento
            End With

            ' EX44 is assigned here, while p_44A_DevolucionFondoAhorroEmpresa adds to it. This
            ' method must therefore run first, or it would overwrite the 44A part.
            mCONCEPTOS("EX44").Total = oCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ' Devolucion Fondo Ahorro Empresa
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern as concept 44, but it uses concept 44A and the "54A" balance. Its exempt
        ' amount is added to EX44 rather than replacing it.
        Try
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            With oCONCEPTO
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
                    If Not (mSALDOS("54A") Is Nothing) Then .Total = mSALDOS("54A").Saldo
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento

                mCONCEPTOS("EX44").Total += .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ' Liquidacion Fondo Ahorro Trabajador
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets concept 43 from captured values. Otherwise it takes the annual accumulation of 54
        ' minus half of concept 71. Division binds before subtraction, so 1000 − 300 / 2 gives
        ' 850. Exento and Gravado are not set here.
        Try

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43")

            With oCONCEPTO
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
    ''' Mirrors concept 43 for concept 43A, drawing on the annual accumulation of 54A. It also
    ''' subtracts half of concept 71.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43A")

            With oCONCEPTO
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
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and caps it at a daily base times the days credited in the month. That
    ''' count combines this period's DVIG, DIAS and DPXP totals with their monthly accumulations
    ''' from the annual collection.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim iDIASIMSS As Integer
        Dim mCONCEPTO As Double, mMONTO As Double, mMONTO_MAXIMO As Double
        Dim mMONTO_MAXIMO_EXENTO As Double
        Dim mDIASxMONTO As Double
        Dim ePeriodo As CLS_PERIODO
        Dim DIAS_NORMALES As Double

        Dim _mTRABAJADOR As CLS_TRABAJADORc

        Try
            ePeriodo = mPERIODO

            _mTRABAJADOR = mTRABAJADOR

            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOSANUALES = mCONCEPTOSANUALES

            mDIAS = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DIAS").Total + oCONCEPTOS("DPXP").Total
            mDIAS += oCONCEPTOSANUALES("DVIG").AcumuladoMensual + oCONCEPTOSANUALES("DIAS").AcumuladoMensual + oCONCEPTOSANUALES("DPXP").AcumuladoMensual

            Dim mBASE_UMA As Double

            ' The base is the UMA daily value when the worker's Aplica_Uma is exactly "SI". Any
            ' other value, including different casing or padding, selects SalarioMinimoDf.
            mBASE_UMA = IIf(_mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mMONTO_MAXIMO = mBASE_UMA * mDIAS
            ' Math.Round with no mode argument rounds a midpoint to the nearest even whole number,
            ' so the cap is always a whole amount.
            mMONTO_MAXIMO = Math.Round(mMONTO_MAXIMO, 0)

            ' A captured entry uses Cap1 as is, even when Cap1 is zero. Without a capture, the
            ' amount is computed only for category "S" in the period that ends the month;
            ' otherwise mCONCEPTO stays at zero.
            If oCONCEPTOS("45").Capturado Then
                mCONCEPTO = oCONCEPTOS("45").Cap1
            Else
                If _mTRABAJADOR.CategoriaFactor = "S" And ePeriodo.IsMesFin Then
                    mCONCEPTO = gPARAMS02.ValesDespensaSc / 30 * mDIAS
                End If
            End If

            If mCONCEPTO > mMONTO_MAXIMO Then
                mCONCEPTO = mMONTO_MAXIMO
            End If

            ' redondear a partir de 50 centavos
            If mCONCEPTO - Decimal.Truncate(mCONCEPTO) >= 0.5 Then
                ' Example: 123.5 has a fraction of 0.5 and becomes 124, while 123.49 falls to the
                ' Else branch and becomes 123.
                mCONCEPTO = Decimal.Truncate(mCONCEPTO) + 1
            Else
                mCONCEPTO = Decimal.Truncate(mCONCEPTO)
            End If

            oCONCEPTOS("45").Total = mCONCEPTO

            ' The total is already capped at a whole-number maximum, and rounding a value at or
            ' below a whole number cannot pass it. So the exempt part equals the total, and the
            ' amount added to PGR1 is zero.
            mMONTO_MAXIMO_EXENTO = IIf(oCONCEPTOS("45").Total <= mMONTO_MAXIMO, oCONCEPTOS("45").Total, mMONTO_MAXIMO)

            oCONCEPTOS("EX49").Total = mMONTO_MAXIMO_EXENTO
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX49").Total
            oCONCEPTOS("PGR1").Total += (oCONCEPTOS("45").Total - oCONCEPTOS("EX49").Total)

            oCONCEPTOS("45").Exento = mMONTO_MAXIMO_EXENTO
            oCONCEPTOS("45").Gravado = oCONCEPTOS("45").Total - oCONCEPTOS("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & _mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the Subsidio_Incap parameter is nonzero. Cap1 is taken as days paid at 40% of
    ''' the daily salary (for example, 300 × 0.4 × 5 = 600). Cap2 is days at the full daily salary,
    ''' and Cap3 is a fixed amount. If all three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _mTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            _mTRABAJADOR = mTRABAJADOR


            If gPARAMS02.Subsidio_Incap <> 0 Then
                If oCONCEPTOS("46").Cap1 <> 0 Then
                    oCONCEPTOS("46").Total = _mTRABAJADOR.SueldoDiario * 0.4 * oCONCEPTOS("46").Cap1
                ElseIf oCONCEPTOS("46").Cap2 <> 0 Then
                    oCONCEPTOS("46").Total = _mTRABAJADOR.SueldoDiario * oCONCEPTOS("46").Cap2
                ElseIf oCONCEPTOS("46").Cap3 <> 0 Then
                    oCONCEPTOS("46").Total = oCONCEPTOS("46").Cap3
                End If

                ' A parameter value of 1 makes the whole amount taxable. Any other nonzero value
                ' makes it all exempt.
                oCONCEPTOS("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, oCONCEPTOS("46").Total)
                oCONCEPTOS("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, oCONCEPTOS("46").Total, 0)

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 50 from the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado;
    ''' otherwise it keeps its prior Total. It is fully taxable and is added to PGR1, so it must run
    ''' before any tax method that reads PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim S_07 As Double

            Dim mAJUSTE As Double

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("50").Cap1 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
            ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
            ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
            End If
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("50").Total


            oCONCEPTOS("50").Exento = 0
            oCONCEPTOS("50").Gravado = oCONCEPTOS("50").Total - oCONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

#Region " ISPT : INFORMATIVO ART_113 Y 113 Y DEPURADORA 81  "

    ''' <summary>
    ''' Produces the informative amount 51B. For each of concepts 31, 31B, 31C, 03 and 04A whose
    ''' Reglamento is 86, it works out the extra tax that the payment causes when spread over a
    ''' month on top of the monthly salary. That extra tax becomes a rate, and the rate is applied
    ''' to the whole payment.
    ''' </summary>
    Public Overloads Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim INFO_113 As New CLS_IMPUESTOS
        Dim INFO_114 As New CLS_IMPUESTOS
        Dim INFO_115 As New CLS_IMPUESTOS

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim P_86 As Double
            Dim DIAS_DEL_MES As Integer
            Dim BASE_GRAVABLE As Double
            Dim DANT As Double
            Dim SGDIA As Double
            Dim SGINTD As Double
            Dim B As Double
            Dim D As Double

            Dim AQ As Double
            Dim AR As Double
            Dim BH As Double
            Dim BF As Double
            Dim BQ As Double
            Dim BR As Double

            oCONCEPTOS = mCONCEPTOS

            ' The monthly salary uses the real length of the month that contains the period's
            ' start date, so February gives 28 or 29 days.
            DIAS_DEL_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            SGDIA = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES

            BF = 0
            BH = 0
            AQ = 0
            AR = 0

            '--- CALCULO DE IMPUESTOS ART 113 
            INFO_113.CalculoReglamento113_(SGDIA)

            ' Only the taxable part of concept 31, its total minus EX31, is used. The other four
            ' concepts use their full totals.
            If oCONCEPTOS("31").Reglamento = 86 Then
                'Beneficios Previsionales
                B = oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total
                ' Example: B = 3650 gives 3650 / 365 × 30.4 = 304 as the monthly share. If the tax
                ' on salary plus 304 is 30.4 higher than on salary alone, BR is 0.1 and the
                ' contribution is 3650 × 0.1 = 365.
                SGINTD = B / 365 * 30.4
                BQ = SGDIA + SGINTD
                ' INFO_114 is reused for each concept, and each call replaces its ISPT. This works
                ' only because D is read right after each call.
                INFO_114.CalculoReglamento113_(BQ)
                D = (INFO_114.ISPT - INFO_113.ISPT)
                ' A zero payment gives a zero monthly share, and this guard avoids dividing by it.
                ' The concept then contributes nothing.
                If (SGINTD) <> 0 Then
                    BR = D / SGINTD
                    BF += B * BR
                Else
                    BF += 0
                End If
            Else
                BF += 0
            End If

            If oCONCEPTOS("31B").Reglamento = 86 Then
                'Beneficios Previsionales
                B = oCONCEPTOS("31B").Total
                SGINTD = B / 365 * 30.4
                BQ = SGDIA + SGINTD
                INFO_114.CalculoReglamento113_(BQ)
                D = (INFO_114.ISPT - INFO_113.ISPT)
                If (SGINTD) <> 0 Then
                    BR = D / SGINTD
                    BF += B * BR
                Else
                    BF += 0
                End If
            Else
                BF += 0
            End If

            If oCONCEPTOS("31C").Reglamento = 86 Then
                'Beneficios Previsionales
                B = oCONCEPTOS("31C").Total
                SGINTD = B / 365 * 30.4
                BQ = SGDIA + SGINTD
                INFO_114.CalculoReglamento113_(BQ)
                D = (INFO_114.ISPT - INFO_113.ISPT)
                If (SGINTD) <> 0 Then
                    BR = D / SGINTD
                    BH = B * BR
                Else
                    BH = 0
                End If
            Else
                BH = 0
            End If

            If oCONCEPTOS("03").Reglamento = 86 Then
                'Beneficios Previsionales
                B = oCONCEPTOS("03").Total
                SGINTD = B / 365 * 30.4
                BQ = SGDIA + SGINTD
                INFO_114.CalculoReglamento113_(BQ)
                D = (INFO_114.ISPT - INFO_113.ISPT)
                If (SGINTD) <> 0 Then
                    BR = D / SGINTD
                    AQ = B * BR
                Else
                    AQ = 0
                End If
            Else
                AQ = 0
            End If

            If oCONCEPTOS("04A").Reglamento = 86 Then
                'Beneficios Previsionales
                B = oCONCEPTOS("04A").Total
                SGINTD = B / 365 * 30.4
                BQ = SGDIA + SGINTD
                INFO_114.CalculoReglamento113_(BQ)
                D = (INFO_114.ISPT - INFO_113.ISPT)
                If (SGINTD) <> 0 Then
                    BR = D / SGINTD
                    AR = B * BR
                Else
                    AR = 0
                End If
            Else
                AR = 0
            End If

            ' Concepts 31 and 31B both accumulate into BF. Concepts 31C, 03 and 04A each have
            ' their own variable, and all five are added here.
            oCONCEPTOS("51B").Total = BF + AQ + BH + AR

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out tax and subsidy straight from the period's named table, applied to the PGR1 total.
    ''' It then splits the difference into 51 (positive) or 51A (negative). For example, a tax of
    ''' 500 against a subsidy of 620 gives a 51A of −120.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim PGR As Double

            Dim ISPT_EST As Double
            Dim SUBSIDIO As Double
            Dim ISPT As Double

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            With mPERIODO
            End With

            PGR = oCONCEPTOS("PGR1").Total

            ISPT_EST = 0
            SUBSIDIO = 0

            ' A PGR1 of zero or less skips the table lookups, so IMP1 and CRED are both written as
            ' zero.
            If PGR > 0 Then
                ISPT_EST = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR)
            End If

            oCONCEPTOS("IMP1").Total = ISPT_EST
            oCONCEPTOS("CRED").Total = SUBSIDIO

            ISPT = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

            ' A net result of exactly zero matches neither branch, so 51 and 51A keep whatever
            ' totals they already had.
            If ISPT > 0 Then
                oCONCEPTOS("51").Total = ISPT
                oCONCEPTOS("51A").Total = 0
            ElseIf ISPT < 0 Then
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = ISPT
            End If

            ' A captured 51 clears 51A. If none of its Cap fields is nonzero, 51 keeps the
            ' computed value.
            If oCONCEPTOS("51").Capturado Then
                oCONCEPTOS("51A").Total = 0
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
                End If
            End If

            ' This block runs after the 51 block, so when both concepts are captured, 51A wins and
            ' 51 ends at zero.
            If oCONCEPTOS("51A").Capturado Then
                oCONCEPTOS("51").Total = 0
                If oCONCEPTOS("51A").Cap1 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
                ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
                ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax by converting income to a monthly base of 30.4166 days. It finds the
    ''' bracket and credit from the 113 and 115 tables, then converts back to the credited days.
    ''' After the first period of the month, it works on month-to-date totals and subtracts what was
    ''' already charged, so each period receives only the difference.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim mDIAS_ORD As Double
            Dim mDIAS_ORD_ANUAL As Double

            Dim tIMPUESTO As DataTable

            Dim INFO_113 As CLS_TABLAS_IMPUESTOS
            Dim INFO_114 As CLS_TABLAS_IMPUESTOS
            Dim INFO_115 As CLS_TABLAS_IMPUESTOS

            Dim mIMP1 As Double
            Dim mCRED As Double

            Dim mPGR As Double
            Dim mPBASE As Double


            Dim mLI_113 As Double
            Dim mEXCED_113 As Double
            Dim mCUOTA_113 As Double
            Dim mPORC_113 As Double

            Dim mCRED_115 As Double

            Dim mISPT_MES As Double
            Dim mISPT As Double
            Dim mISPTA As Double

            Dim oPeriodo As CLS_PERIODO

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPeriodo = mPERIODO
            oANUALES = mANUALES

            ' Unlike the savings fund and concept 45 methods, the day count here also includes
            ' DPEND.
            mDIAS_ORD = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DIAS").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DPXP").Total
            mDIAS_ORD_ANUAL = oANUALES("DVIG").AcumuladoMensual + oANUALES("DPEND").AcumuladoMensual + oANUALES("DIAS").AcumuladoMensual + oANUALES("DPXP").AcumuladoMensual

            ' In the first period of the month, only this period's income and days are used. With
            ' no credited days, the base is set to zero instead of dividing by zero.
            If oPeriodo.IsMesInicio Then
                If mDIAS_ORD > 0 Then
                    mPBASE = oCONCEPTOS("PGR1").Total / mDIAS_ORD * 30.4166
                Else
                    mPBASE = 0
                End If
            Else
                ' Example: 5000 earned over 15 days now plus 5000 over 15 days accumulated gives
                ' 10000 / 30 × 30.4166 ≈ 10138.87 as the monthly base.
                mPBASE = oCONCEPTOS("PGR1").Total + oANUALES("PGR1").AcumuladoMensual
                If (mDIAS_ORD + mDIAS_ORD_ANUAL) <> 0 Then
                    mPBASE /= (mDIAS_ORD + mDIAS_ORD_ANUAL)
                    mPBASE *= 30.4166
                Else
                    mPBASE = 0
                End If
            End If

            '--- mPGR captura SUELDO DIARIO
            If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                ' A nonzero Cap on PGR1 replaces its total. The base is then recomputed from this
                ' period's days alone, even after the first period of the month.
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                mPBASE = oCONCEPTOS("PGR1").Total / mDIAS_ORD * 30.4166
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                mPBASE = oCONCEPTOS("PGR1").Total / mDIAS_ORD * 30.4166
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                mPBASE = oCONCEPTOS("PGR1").Total / mDIAS_ORD * 30.4166
            End If

            INFO_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPBASE)
            INFO_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPBASE)
            INFO_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPBASE)


            mLI_113 = INFO_113.LimiteInferior
            mCUOTA_113 = INFO_113.CuotaFija
            mPORC_113 = INFO_113.Excedente / 100

            ' This is the usual bracket formula: the excess over the lower limit times the bracket
            ' percentage, plus the fixed fee. The Excedente field is stored as a percentage, which
            ' is why it was divided by 100.
            mIMP1 = ((mPBASE - mLI_113) * mPORC_113) + mCUOTA_113

            If oPeriodo.IsMesInicio Then
                oCONCEPTOS("IMP1").Total = (mIMP1 / 30.4166) * mDIAS_ORD
            Else
                ' The monthly tax is brought back to month-to-date days, and the IMP1 already
                ' accumulated this month is subtracted. A drop in month-to-date income can
                ' therefore make this period's IMP1 negative.
                oCONCEPTOS("IMP1").Total = ((mIMP1 / 30.4166) * (mDIAS_ORD + mDIAS_ORD_ANUAL)) - oANUALES("IMP1").AcumuladoMensual
            End If

            If oCONCEPTOS("IMP1").Capturado Then
                If oCONCEPTOS("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                ElseIf oCONCEPTOS("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
                ElseIf oCONCEPTOS("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
                Else
                    ' This branch is reached only when every Cap field is zero, so a captured IMP1
                    ' with no values becomes zero.
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                End If
            End If

            oCONCEPTOS("SUBS").Total = 0
            oCONCEPTOS("SUBN").Total = 0

            mCRED_115 = INFO_115.CuotaFija

            If oPeriodo.IsMesInicio Then
                oCONCEPTOS("CRED").Total = (mCRED_115 / 30.4166) * mDIAS_ORD
            Else
                ' The credit is prorated the same way as the tax. A captured CRED always takes
                ' Cap1, even when Cap1 is zero.
                oCONCEPTOS("CRED").Total = ((mCRED_115 / 30.4166) * (mDIAS_ORD + mDIAS_ORD_ANUAL)) - oANUALES("CRED").AcumuladoMensual
            End If

            If oCONCEPTOS("CRED").Capturado Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            End If

            mISPTA = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
            ' A net of exactly zero goes to the Else branch, which sets 51 to zero and 51A to
            ' zero.
            If mISPTA > 0 Then
                oCONCEPTOS("51").Total = mISPTA
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = mISPTA
            End If

            If oCONCEPTOS("51").Capturado Then
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
                End If
            End If
            ' The 51A override depends only on its Cap fields, not on Capturado. It does not clear
            ' 51, so both can end up nonzero.
            If oCONCEPTOS("51A").Cap1 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-to-date version without day conversion. The base is the current PGR1 plus its monthly
    ''' accumulation, used directly as a monthly amount; for example, 4000 plus 6000 gives a base of
    ''' 10000. The bracket tax and the credit each have their accumulated monthly amounts
    ''' subtracted, and no captured values are applied.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ESPECIAL_( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS_ORD As Double
        Dim mDIAS_ORD_ANUAL As Double

        Dim tIMPUESTO As DataTable

        Dim INFO_113 As CLS_TABLAS_IMPUESTOS
        Dim INFO_114 As CLS_TABLAS_IMPUESTOS
        Dim INFO_115 As CLS_TABLAS_IMPUESTOS

        Dim mIMP1 As Double
        Dim mCRED As Double

        Dim mPGR As Double
        Dim mPBASE As Double


        Dim mLI_113 As Double
        Dim mEXCED_113 As Double
        Dim mCUOTA_113 As Double
        Dim mPORC_113 As Double

        Dim mCRED_115 As Double

        Dim mISPT_MES As Double
        Dim mISPT As Double
        Dim mISPTA As Double

        Dim oPeriodo As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPeriodo = mPERIODO
            oANUALES = mANUALES

            mPBASE = oCONCEPTOS("PGR1").Total + oANUALES("PGR1").AcumuladoMensual

            INFO_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPBASE)
            INFO_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPBASE)
            INFO_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPBASE)

            mLI_113 = INFO_113.LimiteInferior
            mCUOTA_113 = INFO_113.CuotaFija
            mPORC_113 = INFO_113.Excedente / 100

            mIMP1 = ((mPBASE - mLI_113) * mPORC_113) + mCUOTA_113

            ' Only the difference from the tax already accumulated this month is charged to this
            ' period.
            oCONCEPTOS("IMP1").Total = mIMP1 - oANUALES("IMP1").AcumuladoMensual


            oCONCEPTOS("SUBS").Total = 0
            oCONCEPTOS("SUBN").Total = 0

            mCRED_115 = INFO_115.CuotaFija

            oCONCEPTOS("CRED").Total = mCRED_115 - oANUALES("CRED").AcumuladoMensual

            mISPTA = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
            ' As in d_51_ISPT_, a net of zero or less goes to 51A, and 51 is set to zero.
            If mISPTA > 0 Then
                oCONCEPTOS("51").Total = mISPTA
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = mISPTA
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ESPECIAL_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function


#End Region

End Class
