' Computes the fixed payable perceptions of a payroll run: attendance and productivity bonuses,
' gasoline vouchers, the savings fund, and the return and settlement of savings-fund balances.
' Each routine receives the worker, the period and the shared concept collection keyed by concept
' code, and writes its result into that collection as Total, Exento and Gravado rather than
' returning it. Each routine first checks whether the concept was captured (Capturado, with
' amounts in Cap1 to Cap3) and uses that capture instead of, or as the base for, its own
' calculation. Several routines also add into shared items such as PGR1, PSGR, EX42 and EX44, so
' those totals depend on which routines already ran in the same pass. Rates and caps come from the
' global gPARAMS02, and any exception is shown in a message box and swallowed, which can leave the
' collection partly updated.
Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

#Region "PERCEPCIONES FIJAS"

#Region "PERCEPCIONES A PAGO"

    ''' <summary>
    ''' Attendance bonus for concept 41. A capture wins, taking the first nonzero of Cap1, Cap2 and
    ''' Cap3. Otherwise the amount is computed from the worker's category and gPARAMS02, then capped
    ''' at the daily base times the DNOM total. The cap applies only to the computed path, never to
    ''' a capture.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Daily base for the rate-style bonuses. It is the UMA when concept 41 has AplicaUma "SI"
        ' and the DF minimum wage otherwise. It is reused as the multiplier in the cap.
        Dim mDiasPorSalario As Double
        Dim mIMSS As Double
        Dim dSueldoDiario As Double
        Dim dIMSSImporte As Double

        Try

            With mTRABAJADOR

                'PAGO EN CONTPAQ
                mDiasPorSalario = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'MODIFICACION PARA O2 02/12/2018
                mIMSS = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                dSueldoDiario = mCONCEPTOS("DNOM").Total
                ' Cap for the computed bonus. For example, a daily base of 100 and a DNOM total of
                ' 15 give a cap of 1500.
                dIMSSImporte = mDiasPorSalario * dSueldoDiario

                With mCONCEPTOS("41")
                    ' Capture priority runs Cap1, then Cap2, then Cap3. The first nonzero one
                    ' wins, and all zero yields a Total of 0.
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
                        ' Category "C" uses the Cp rate first and falls back to the fixed Cc
                        ' amount. If neither parameter is positive, Total keeps whatever value it
                        ' already had.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' Rate path: base × Cp × (DVIG − DAUS). For example, 100 × 0.1 × (15 −
                            ' 2) gives 130.
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                'de acuerdo con el ayudante general (buscarlo en algun operario) para sacar el Sueldo Diario por dependiente
                                .Total = mDiasPorSalario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                'de acuerdo con el ayudante general (buscarlo en algun operario) para sacar el Sueldo Diario por dependiente
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else
                            'para sacar el Sueldo Diario por dependiente de personal administrativo
                            If gPARAMS02.PremioAsistenciaSc > 0 Then .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total) Else If gPARAMS02.PremioAsistenciaSp > 0 Then .Total = mDiasPorSalario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                        ' Ties also take the cap value, since the test uses >=. Example: a
                        ' computed 1600 against a cap of 1500 becomes 1500.
                        If .Total >= dIMSSImporte Then
                            .Total = dIMSSImporte
                        End If
                    End If

                    .Exento = 0 'DiasPorSalario--> quito el dias por salario 27/02/2013
                    ' The whole bonus is taxable because Exento is fixed at zero.
                    .Gravado = .Total - .Exento
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41A. A capture sets the base, Cap2 over Cap1. For company "012" in a
    ''' month-end period, a fixed amount chosen by position code is then added on top of that base,
    ''' whether it was captured or already held. The result is mirrored into 53E and added into
    ''' PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim bp As Boolean

        Try

            With mCONCEPTOS
                ' With no capture, Total keeps its incoming value, and the month-end bonus below
                ' adds to it.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' Both conditions must hold. Any other company, or a period that is not month-end,
                ' gets no position bonus.
                bp = (mTRABAJADOR.ClaveCompania.Trim = "012") And mPERIODO.IsMesFin

                If bp = True Then
                    ' Mid is 1-based, so this reads characters 5 to 7 of the trimmed position
                    ' code. "ABCD605X" yields "605" and earns 100. A code shorter than 5
                    ' characters yields an empty match and no bonus. The three code groups do not
                    ' overlap, so at most one amount is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A amount rather than accumulated.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is increased, not set, so it ends as the running sum of every routine that
                ' feeds it in this pass.
                .Item("PGR1").Total += .Item("41A").Total 'daño colateral poner a gravable para P053A

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Perfect-attendance concept 41B. It uses its own Cap1 when captured. Otherwise, for company
    ''' "005" at branch "005" only, it copies the Cap1 capture field of 40B, not 40B's Total. Any
    ''' other worker keeps the prior 41B Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Attendance bonus 41C, worth one day of salary, mirrored into 40B with 40B kept fully
    ''' taxable. A capture is read as a number of days: Cap1 = 2 with SueldoDiario 300 gives 600.
    ''' Uncaptured, only company "002" workers who meet the category, type and department filter
    ''' qualify.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim Dactr As Double

        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' CategoriaFactor is compared untrimmed here, so a padded "S " does not match.
                    ' TipoTrabajador and ClaveDepartamento are trimmed first.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And
                        (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                        (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then


                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        'Se agregaron las siguientes cuatro lineas 1/8/2017 
                        'RESTAR NORMALMENTE LOS DIAS AUSENTISMO CON DIAS ORDINARIOS
                        'O CON DIAS REMANENTES  A ESTOS 
                        'porque algunos trabajadore  inasistieron y si se pudo negociar con ellos la asistencia
                        Dactr = .Item("DAUS").Total - .Item("DIASO").Total
                        ' Any nonzero net absence, negative ones included, or any DIASR value
                        ' cancels the one-day bonus.
                        If Dactr <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                ' This runs for every worker, so non-qualifying workers add their existing 41C
                ' Total into PGR1.
                .Item("PGR1").Total += .Item("41C").Total 'daño colateral poner a gravable para P053A
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Productivity bonus 41D. Its amount comes only from Cap1 when captured; otherwise the
    ''' existing Total is kept. It is fully taxable and is added into PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total 'daño colateral poner a gravable para P053A
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sales productivity 41E, handled the same way as 41D: a captured Cap1 or the existing Total,
    ''' fully taxable, added into PGR1.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total 'daño colateral poner a gravable para P053A
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    'FONDO DE AHORRO
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                                ByVal MOD_CALCULO As String)


        ' Savings fund, concept 42. The fund is the worker's daily salary times the paid days
        ' times a rate. It is capped at 13% of the base for those days, and the exempt part is
        ' limited to what remains of the annual 13% allowance. The taxable rest goes into PSGR,
        ' and for company "001" the fund may be deducted from concept 13. MOD_CALCULO "F" marks a
        ' termination calculation.
        Dim rowsEXTRAS() As DataRow

        Dim mDiasORD As Double
        Dim mFactorFondo As Double
        Dim DiasRemanentes As Double
        Dim Ausentismo As Double
        Dim mFondoAhorro As Double
        Dim DiasPorSalario As Integer

        Dim dSueldoDiario As Double
        Dim mUMA_Diario As Double

        Dim The13PorCientoDeDiasLab As Double
        Dim The13PorCiento_ As Double

        Dim EXENTO As Boolean

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            ' Only this innermost With resolves the .Item calls below, so they
                            ' read mCONCEPTOS. The outer With blocks have no effect on them.
                            With mCONCEPTOS
                                ''''''''''''''''''''''''''''''''''''
                                '''''FONDO AHORRO DE ACUERDO
                                ''''''''''''''''''''''''''''''''''''
                                dSueldoDiario = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' The base for the exemption cap is chosen by the boolean
                                ' Exento_UMA, not by the "SI" string test used for the base above.
                                mUMA_Diario = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                ''Fondo Ahorro 13% del SalarioMinimo * No de dias Laborados otorgados
                                DiasRemanentes = .Item("DVAC").Total
                                ' In termination mode vacation days do not count toward the fund.
                                If MOD_CALCULO = "F" Then DiasRemanentes = 0

                                ' 30 × 10 × 0.13 is 39 daily bases. Divided by 30 and multiplied
                                ' by the days, this becomes 1.3 bases per day. Example: base 100
                                ' and 15 days give 3900 / 30 × 15 = 1950.
                                The13PorCientoDeDiasLab = dSueldoDiario * 30 * 10 * 0.13
                                The13PorCientoDeDiasLab = The13PorCientoDeDiasLab / 30 * (.Item("DNOM").Total + DiasRemanentes + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                                ''FondoAhorro 13% del UMA
                                The13PorCiento_ = mUMA_Diario * 30 * 10 * 0.13

                                'RESTA AL 13% AC. DEL AÑO
                                ' ya no puede ser mayor a la UMA
                                The13PorCiento_ -= mANUALES.Item("EX42").AcumuladoMensual
                                ' Remaining annual exemption, floored at zero. Example: base 100
                                ' gives 3900; with 3000 already accumulated in EX42, 900 remains.
                                The13PorCiento_ = IIf(The13PorCiento_ <= 0, 0, The13PorCiento_)


                                ''''''''''''''''''''''''''
                                DiasPorSalario = mPERIODO.Dias

                                ' A captured amount is fully exempt, without the 13% caps applied
                                ' below.
                                If mCONCEPTOS("42").Capturado Then
                                    If mCONCEPTOS("42").Cap1 <> 0 Then
                                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                        mFondoAhorro = mCONCEPTOS("42").Total
                                    Else
                                        mFondoAhorro = 0
                                        mCONCEPTOS("42").Total = mFondoAhorro
                                    End If

                                    ' In termination mode the fund is paid only when the concept
                                    ' is flagged IsFiniquito. Otherwise every capture field is
                                    ' zeroed and Capturado is cleared, so a later pass computes it
                                    ' afresh.
                                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                        mFondoAhorro = 0
                                        mCONCEPTOS("42").Cap1 = mFondoAhorro
                                        mCONCEPTOS("42").Cap2 = mFondoAhorro
                                        mCONCEPTOS("42").Cap3 = mFondoAhorro
                                        mCONCEPTOS("42").Total = mFondoAhorro
                                        mCONCEPTOS("42").Capturado = False
                                    End If

                                    mCONCEPTOS("42").Exento = mFondoAhorro
                                Else

                                    ' Both lists are matched as ",code,", so the stored parameter
                                    ' needs leading and trailing commas for its first and last
                                    ' codes to match. An exit here leaves 42, EX42 and PSGR
                                    ' untouched and skips the company "001" adjustment.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function

                                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                    mDiasORD = (.Item("DVIG").Total + DiasRemanentes + .Item("SEPD").Total + .Item("DPEND").Total)

                                    ' Remaining days grow by DIASC, DPEND and SEPD on top of the
                                    ' vacation days.
                                    DiasRemanentes = DiasRemanentes + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                    Ausentismo = .Item("DAUS").Total - .Item("DIASO").Total

                                    ' Example: DVIG 15 with no extra days, DAUS 2 and DIASO 1
                                    ' gives 15 − 1 = 14 days. A negative result is floored to 0.
                                    mDiasORD = .Item("DVIG").Total + DiasRemanentes - Ausentismo
                                    If mDiasORD <= 0 Then mDiasORD = 0

                                    ' Worker types starting with "S" take the Sp rate, and all
                                    ' others take the Cp rate.
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        mFactorFondo = gPARAMS02.FondoAhorroSp
                                    Else
                                        mFactorFondo = gPARAMS02.FondoAhorroCp
                                    End If

                                    mFondoAhorro = mTRABAJADOR.SueldoDiario * mDiasORD * mFactorFondo

                                    ' Cap1 stores the day count, not an amount, when the fund is
                                    ' computed.
                                    mCONCEPTOS("42").Cap1 = mDiasORD
                                    mCONCEPTOS("42").Total = mFondoAhorro


                                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                        mFondoAhorro = 0
                                        mCONCEPTOS("42").Cap1 = mFondoAhorro
                                        mCONCEPTOS("42").Cap2 = mFondoAhorro
                                        mCONCEPTOS("42").Cap3 = mFondoAhorro
                                        mCONCEPTOS("42").Total = mFondoAhorro
                                        mCONCEPTOS("42").Capturado = False
                                    End If


                                    ' The Total set above is replaced below by this capped value.
                                    If mFondoAhorro > The13PorCientoDeDiasLab Then
                                        mFondoAhorro = The13PorCientoDeDiasLab
                                    End If
                                    ' The exempt part is the smaller of the fund and the remaining
                                    ' annual allowance. Example: a fund of 1950 against 900
                                    ' remaining gives Exento 900.
                                    If mFondoAhorro > The13PorCiento_ Then
                                        'RESTA AL 13% AC. DEL AÑO
                                        mCONCEPTOS("42").Exento = The13PorCiento_
                                    Else
                                        mCONCEPTOS("42").Exento = mFondoAhorro
                                    End If
                                End If
                                mCONCEPTOS("42").Total = mFondoAhorro
                                ' EX42 carries this period's exempt amount for other concepts to
                                ' read.
                                mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento

                                ' PSGR is not increased for payroll type 6, since the fund is
                                ' zeroed below.
                                If mPERIODO.TipoNomina = 6 Then
                                    ' Payroll type 6 pays no fund, so the concept and its exempt
                                    ' mirror are all zeroed.
                                    mCONCEPTOS("42").Total = 0
                                    mCONCEPTOS("EX42").Total = 0
                                    mCONCEPTOS("42").Exento = 0
                                    mCONCEPTOS("42").Gravado = 0
                                Else
                                    'GRAVABLE SUBSIDIO (Item("SUBSIDIO")).Total
                                    mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total
                                End If

                                ' la compañia 001 no da el fondo de ahorro, pero puede hacer un anticipo a su compensacion por desempeño

                                If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                                    ' Single quotes are doubled so the worker key stays valid
                                    ' inside the DataTable.Select filter string. Only the first
                                    ' matching row is read.
                                    rowsEXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                    EXENTO = False

                                    If rowsEXTRAS.Length > 0 Then
                                        ' A DBNull flag counts as False.
                                        EXENTO = IIf(Not IsDBNull(rowsEXTRAS(0)("COMP_EJECUTIVA")), rowsEXTRAS(0)("COMP_EJECUTIVA"), False)
                                    End If


                                    If EXENTO = True Then
                                        ' The fund is subtracted from concept 13 only when 13 is
                                        ' positive. No floor is applied, so a fund larger than 13
                                        ' takes it below zero. Concept 13 is then made fully
                                        ' taxable.
                                        If mCONCEPTOS("13").Total > 0 Then
                                            mCONCEPTOS("13").Total -= mCONCEPTOS("42").Total
                                            mCONCEPTOS("13").Exento = 0
                                            mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                                        End If
                                    End If
                                End If

                            End With

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''Ajuste para Saldos Acumulados de Fondo de Ahorro
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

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
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Gasoline vouchers on concept 43. It uses Cap1 when captured, is fully taxable and adds into
    ''' PGR1. The liquidation routine further down also writes concept 43, so whichever runs later
    ''' sets its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total 'daño colateral poner a gravable para P053A
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Return of the worker's savings-fund balance, concept 44. A capture takes the first nonzero
    ''' of Cap1 to Cap3 and leaves Exento and Gravado as they were. Otherwise the saldo under key
    ''' "54" becomes a fully exempt Total.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("44")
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
                    ' When no saldo exists for "54", the concept keeps all its prior values and
                    ' EX44 is not touched.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        ' EX44 is accumulated, and the employer return 44A adds into it too, so it
                        ' ends as the sum of both exempt returns.
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employer counterpart of 44, using the saldo under key "54A". It adds its fully exempt amount
    ''' into the same EX44 accumulator. A capture takes the first nonzero of Cap1 to Cap3.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("44A")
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
                    If mSALDOS("54A") IsNot Nothing Then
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
    ''' Worker savings-fund liquidation on concept 43. A capture takes the first nonzero of Cap1 to
    ''' Cap3. Otherwise the total is the annual accumulation of concept 54 minus half of concept
    ''' 71's Total. Example: 10000 − 800 / 2 = 9600. Exento and Gravado are not changed here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("43")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2) 'DIVISIÓN ENTRE 2 POR MES
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employer liquidation on concept 43A, with the same capture priority. It uses the same
    ''' formula on concept 54's annual accumulation and concept 71, so without captures it produces
    ''' the same amount as the worker routine.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2) 'DIVISIÓN ENTRE 2 POR MES
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region
#End Region

#End Region

End Class
