' Computes payroll perception concepts for one worker: each public function reads and writes
' entries of the concept collection by short keys, usually turning captured values (Cap1 to Cap3)
' or day counts, daily wage and gPARAMS02 settings into a Total, then splitting it into Exento and
' Gravado. Several functions add their result to the running PGR1 sum, and p_42_FondoAhorro adds
' to EXEN, so each should run once per worker calculation. Some read totals left by others:
' p_44Z_LIQFAEMPTRAB_ consumes and zeroes 44, 44A and 28, and d_51x reads 08A, 31, EX31 and 31A.
' Errors are shown in a message box and not rethrown, so the run continues with partly updated
' entries.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CONSOFT.DB.mdlDB
Imports CONSOFT.NOMIPAQ
Imports LORVAVEX.ESPIRIT.CALCULO.salarios
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.impuestos

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Uses only the 41D entry and the shared PGR1 sum; the worker, period, annual, saldo and
    ''' overtime arguments are accepted but not read. When 41D is not captured its Total keeps
    ''' whatever value it already holds, and this function only feeds PGR1 and fixes the
    ''' exempt/taxable split.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The With block adds nothing here, since every access names mCONCEPTOS explicitly.
        With mCONCEPTOS
            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS.Item("41D").Capturado Then
                    ' A captured entry takes Cap1 only; Cap2 and Cap3 are ignored, unlike the
                    ' first-nonzero chain used by 42A, 44 and others below.
                    mCONCEPTOS("41D").Total = mCONCEPTOS("41D").Cap1
                End If


                ' PGR1 is a running sum fed by several functions in this class (41D, 41E, 43, 45A,
                ' 50, 56B), so calling this twice for the same worker adds 41D twice. Example:
                ' PGR1 = 1000 and 41D = 250 gives 1250.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("41D").Total

                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("41D").Exento = 0.0
                ' With Exento forced to zero the whole Total is taxable, so Gravado always equals
                ' Total.
                mCONCEPTOS("41D").Gravado = mCONCEPTOS("41D").Total - mCONCEPTOS("41D").Exento


            Catch ex As Exception
                ' The exception is only displayed; the calculation goes on with 41D possibly
                ' half-updated.
                MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same steps as p_41D_PREMIO_PRODUCTIVIDAD_, applied to entry 41E: a captured Cap1 becomes
    ''' Total, Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS.Item("41E").Capturado Then
                    ' Only Cap1 counts for a captured 41E; an uncaptured entry keeps its current
                    ' Total.
                    mCONCEPTOS("41E").Total = mCONCEPTOS("41E").Cap1
                End If


                ' Adds to the same PGR1 sum as 41D, so the order of these two calls does not
                ' change the sum.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("41E").Total

                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("41E").Exento = 0.0
                mCONCEPTOS("41E").Gravado = mCONCEPTOS("41E").Total - mCONCEPTOS("41E").Exento


            Catch ex As Exception
                MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
            End Try
        End With
    End Function


    'FONDO DE AHORRO
    '#84
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal MOD_CALCULO As String)


        ' Computes entry 42 either from capture or from net paid days times daily wage times a
        ' gPARAMS02 rate, capped by a limit derived from the zone minimum wage; the result goes to
        ' 42 and EX42 and is added to EXEN. MOD_CALCULO = "F" removes the DVAC days and, unless 42
        ' is flagged IsFiniquito, clears the entry.
        Dim mBASE_IMPUESTOS As Double = 0
        Dim mFONDO_AHORRO As Double = 0

        Try
            ' The With block only supplies .Dias and .TipoNomina from the period; the concepts and
            ' the worker are read through their own names.
            With mPERIODO

                Dim Mtrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Zone minimum wage from the shared parameters; it drives the cap computed just
                ' below.
                Dim SALARIO_MINIMO = gPARAMS02.SalarioMinimoZona

                Dim CONCEPTO As CLS_CONCEPTO
                Dim PAGADO_0_29, PAGADO_30_40 As Double
                Dim DIAS_LAB_0_29 As Integer
                Dim DIAS_LAB_30_40 As Double
                Dim IMPORTE_0_29, IMPORTE_30_40, IMPORTE_TOTAL As Double
                Dim PORCENTAJE_COTIZACION, DIAS_PAGAR_FA As Double
                Dim MAXIMO_FONDO_AHORRO As Double
                Dim PORC_FONDO_AHORRO As Double
                Dim d401 As Double
                Dim a402 As Double
                Dim d341 As Double

                'Calculo 29.09.12
                Dim DIAS_VACACIONES As Double

                ' DVAC days feed both the cap and the paid-day count; in mode F they are removed
                ' from both.
                DIAS_VACACIONES = mCONCEPTOS("DVAC").Total
                'Sin Aguinaldo 
                If MOD_CALCULO = "F" Then
                    DIAS_VACACIONES = 0
                End If
                ' Monthly cap is 13% of ten months of minimum wage at 30 days. Example:
                ' SALARIO_MINIMO 100 gives 100 * 30 * 10 * 0.13 = 3900.
                MAXIMO_FONDO_AHORRO = (SALARIO_MINIMO * 30 * 10) * 0.13  '13%
                ' The monthly cap is turned into a daily figure and multiplied by DNOM + DVAC +
                ' SEPD + DPEND days. Example: 3900 / 30 = 130 per day; with 10 + 0 + 3 + 2 = 15
                ' days the cap is 1950. The cap counts DNOM days, while the computed amount below
                ' counts DVIG days.
                MAXIMO_FONDO_AHORRO = (MAXIMO_FONDO_AHORRO / 30) * (mCONCEPTOS("DNOM").Total + DIAS_VACACIONES + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total)
                'Fin de calculo

                DIAS_LAB_0_29 = .Dias
                ' Captured path: the amount comes from Cap1 alone and is not limited by
                ' MAXIMO_FONDO_AHORRO, which only applies in the computed path.
                If mCONCEPTOS_("42").Capturado Then
                    If mCONCEPTOS_("42").Cap1 <> 0 Then
                        mCONCEPTOS_("42").Total = mCONCEPTOS("42").Cap1
                        mFONDO_AHORRO = mCONCEPTOS("42").Total
                    Else
                        ' A capture with Cap1 = 0 sets the amount to zero rather than falling back
                        ' to the calculation.
                        mFONDO_AHORRO = 0
                        mCONCEPTOS("42").Total = mFONDO_AHORRO
                    End If
                    ' In mode F only entries flagged IsFiniquito keep an amount; otherwise every
                    ' capture field is zeroed and Capturado is cleared, so a later pass treats 42
                    ' as not captured.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then

                        mFONDO_AHORRO = 0
                        With mCONCEPTOS("42")
                            .Cap1 = mFONDO_AHORRO
                            .Cap2 = mFONDO_AHORRO
                            .Cap3 = mFONDO_AHORRO
                            .Total = mFONDO_AHORRO
                            .Capturado = 0
                        End With

                    End If

                    ' The whole amount is exempt, so Gravado ends at 0; the common assignments
                    ' after the If repeat this split.
                    mCONCEPTOS("42").Exento = mFONDO_AHORRO
                    mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                Else

                    'EL TRABAJADOR NO APLICA SI APARECE EN LA CLAVE DE DEPARTAMENTO
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & Mtrab.ClaveDepartamento.Trim & ",") <> 0 Then GoTo SALIR_FONDO_AHORRO_
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & Mtrab.ClavePuesto.Trim & ",") <> 0 Then GoTo SALIR_FONDO_AHORRO_

                    Dim DIAS_PAGADO = mCONCEPTOS("DVIG").Total + DIAS_VACACIONES + _
                                      mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                    ' Paid days start as DVAC + DIASC + DPEND + SEPD; DVIG is added two lines
                    ' below.
                    PAGADO_0_29 = DIAS_VACACIONES + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                    ' DAUS days net of DIASO are the days to deduct.
                    PAGADO_30_40 = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                    ' Example: DVIG 15, the four added counts 0, DAUS 2 and DIASO 1 give 15 + 0 -
                    ' (2 - 1) = 14 paid days.
                    PAGADO_0_29 = mCONCEPTOS("DVIG").Total + PAGADO_0_29 - PAGADO_30_40

                    ' Absences larger than the paid days would give a negative count; flooring at
                    ' zero keeps the amount from going negative.
                    If PAGADO_0_29 <= 0 Then PAGADO_0_29 = 0

                    ' Only the first character of the trimmed worker type decides the rate: "S"
                    ' selects FondoAhorroSp, anything else FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PORCENTAJE_COTIZACION = gPARAMS02.FondoAhorroSp
                    Else
                        PORCENTAJE_COTIZACION = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: daily wage 200, 14 days and rate 0.13 give 200 * 14 * 0.13 = 364.
                    ' Cap1 records the day count used, not an amount.
                    mFONDO_AHORRO = Mtrab.SueldoDiario * PAGADO_0_29 * PORCENTAJE_COTIZACION
                    mCONCEPTOS("42").Cap1 = PAGADO_0_29
                    mCONCEPTOS("42").Total = mFONDO_AHORRO
                    ' Same mode-F rule as the captured path, applied after the computed amount is
                    ' stored.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        mFONDO_AHORRO = 0
                        With mCONCEPTOS("42")
                            .Cap1 = mFONDO_AHORRO
                            .Cap2 = mFONDO_AHORRO
                            .Cap3 = mFONDO_AHORRO
                            .Total = mFONDO_AHORRO
                            .Capturado = 0
                        End With
                    End If

                    ' Example: 364 against a cap of 1950 is kept; 2100 would be cut to 1950. Only
                    ' mFONDO_AHORRO is reduced here; the Total of 42 is overwritten with it right
                    ' after this If.
                    If mFONDO_AHORRO > MAXIMO_FONDO_AHORRO Then
                        mFONDO_AHORRO = MAXIMO_FONDO_AHORRO
                    End If
                End If

                ' Common tail for both paths: Total, EX42 and Exento all receive the same amount,
                ' so Gravado is 0. EXEN is a running exempt sum, so this function should run once
                ' per worker calculation.
                mCONCEPTOS("42").Total = mFONDO_AHORRO
                mCONCEPTOS("EX42").Total = mFONDO_AHORRO
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total
                mCONCEPTOS("42").Exento = mFONDO_AHORRO
                mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                ' Payroll type 6 clears 42 and EX42 after the tail above; EXEN is not revisited
                ' here, so the amount already added to it stays.
                If .TipoNomina = 6 Then
                    mCONCEPTOS("42").Total = 0
                    mCONCEPTOS("EX42").Total = 0
                    mCONCEPTOS("42").Exento = 0
                    mCONCEPTOS("42").Gravado = 0
                End If

            End With

        Catch ex As Exception
            ' Shows the error and continues; concept 42 keeps whatever had been written before the
            ' failure.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the exclusion jumps; it lies outside the Try, so excluded workers leave the function
' with no change to concept 42.
SALIR_FONDO_AHORRO_:
    End Function

    'INTERESES FONDO DE AHORRO
    '#85
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Captured 42A takes the first nonzero of Cap1, Cap2, Cap3, or 0; an uncaptured entry
        ' keeps its Total. Exento and Gravado are both set to 0 whatever the Total, so this amount
        ' is not split between exempt and taxable, and it is not added to PGR1.
        Dim mCONCEPTO As CLS_CONCEPTO


        Try

            mCONCEPTO = mCONCEPTOS.Item("42A")

            'REGLA generica para conceptos PERIODICOS
            '(VER CLS_PERIODICOS.p_42A_InteresesFondoAhorro )
            'SI (capturado ENTONCES
            ' TOTAL=CAP1)

            If mCONCEPTO.Capturado Then
                ' Example: Cap1 0, Cap2 120, Cap3 80 gives Total 120; the first nonzero wins and
                ' later ones are not summed.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            End If

            'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
            'SI (tiene REGLA) ENTONCES
            '   EXENTO= calculo exento )

            'REGLA para asignar el TOTAL GRAVADO
            'GRAVADO = TOTAL - EXENTO
            mCONCEPTO.Exento = 0.0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function


    'VALES DE GASOLINA
    '#86
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Takes only the 43 entry and PGR1, with the same pattern as 41D. Entry 43 is also written
        ' by p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two runs later decides its
        ' Total.
        With mCONCEPTOS

            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS.Item("43").Capturado Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap1
                End If

                ' Adds the current 43 Total to PGR1 on every call.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("43").Total

                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("43").Exento = 0.0
                ' Exento is 0, so the whole 43 Total is taxable.
                mCONCEPTOS("43").Gravado = mCONCEPTOS("43").Total - mCONCEPTOS("43").Exento


            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
            End Try

        End With

    End Function
    '#87
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Captured 44 uses the first nonzero capture field; otherwise Total comes from the saldo
        ' under key 54 when the saldo collection returns an object for it, and is left unchanged
        ' when it returns Nothing. The amount is neither exempt nor taxable here, and
        ' p_44Z_LIQFAEMPTRAB_ later folds it into 44Z and resets it.
        Dim miCONCEPTO As CLS_CONCEPTO

        Try
            miCONCEPTO = mCONCEPTOS("44")

            ' With mANUALES has no effect; annual data is not read in this function.
            With mANUALES

                If miCONCEPTO.Capturado Then

                    'SI NO VIENE TOTAL EN CAP1 LO TRATO DE CALCULAR
                    If miCONCEPTO.Cap1 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap1
                    ElseIf miCONCEPTO.Cap2 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap2
                    ElseIf miCONCEPTO.Cap3 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap3
                    Else
                        miCONCEPTO.Total = 0
                    End If
                Else
                    ' The Nothing check lets a worker without a 54 saldo pass without an
                    ' exception.
                    If Not mSALDOS("54") Is Nothing Then
                        miCONCEPTO.Total = mSALDOS("54").Saldo
                    End If
                End If
                miCONCEPTO.Exento = 0.0
                ' Both Exento and Gravado are set to zero even when Total is nonzero.
                miCONCEPTO.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    '#88
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same rules as p_44_DevolucionFondoAhorroTrabajador, applied to entry 44A and saldo key
        ' 54A.
        Dim miCONCEPTO As CLS_CONCEPTO

        Try

            miCONCEPTO = mCONCEPTOS("44A")

            With mANUALES

                If miCONCEPTO.Capturado Then

                    'SI NO VIENE TOTAL EN CAP1 LO TRATO DE CALCULAR
                    If miCONCEPTO.Cap1 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap1
                    ElseIf miCONCEPTO.Cap2 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap2
                    ElseIf miCONCEPTO.Cap3 <> 0 Then
                        miCONCEPTO.Total = miCONCEPTO.Cap3
                    Else
                        miCONCEPTO.Total = 0
                    End If
                Else
                    ' When no 54A saldo is returned, Total keeps its prior value instead of being
                    ' reset.
                    If Not mSALDOS("54A") Is Nothing Then
                        miCONCEPTO.Total = mSALDOS("54A").Saldo
                    End If
                End If
                miCONCEPTO.Exento = 0.0
                miCONCEPTO.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function



    'LIQUIDACION FONDO DE AHORRO
    '#89
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uses entry 43, which p_43_ValesGasolina_ also writes. Captured: first nonzero capture
        ' field, or 0. Otherwise Total is derived from the annual accumulation of 54 and the 71
        ' Total. Exento and Gravado are not assigned here, so they keep whatever they held.
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("43")

            With mANUALES
                '#69.a
                'REGLA para asignar el importe del CONCEPTO
                'SI (capturado ENTONCES
                'De acuerdo a los nuevos calculos de aguinaldo 
                'SI capturado se toma el de la captura
                If mCONCEPTO.Capturado Then

                    'SI NO VIENE TOTAL EN CAP1 LO TRATO DE CALCULAR
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' Division binds before subtraction, so only the 71 Total is halved. Example:
                    ' AcumuladoAnual 1000 and 71 Total 200 give 1000 - 100 = 900.
                    mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    '#90
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Entry 43A is filled with the same capture chain as 43; neither Exento nor Gravado is
        ' assigned.
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("43A")

            With mANUALES
                '#69.a
                'REGLA para asignar el importe del CONCEPTO
                'SI (capturado ENTONCES
                'DE acuerdo a los nuevos calculos de aguinaldo 
                'SI capturado se toma el de la captura
                If mCONCEPTO.Capturado Then

                    'SI NO VIENE TOTAL EN CAP1 LO TRATO DE CALCULAR
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' The same rule as the employee settlement, but on the company fund 54A.
                    mCONCEPTO.Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


    '#91
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Combines 44, 44A and 28 into 44Z, then zeroes the three sources so their amounts appear
        ' only once. It should run after p_44_DevolucionFondoAhorroTrabajador and
        ' p_44A_DevolucionFondoAhorroEmpresa; earlier, it would sum whatever those entries held
        ' before.
        With mCONCEPTOS

            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS.Item("44Z").Capturado Then
                    ' A captured entry with all three capture fields zero keeps its previous
                    ' Total, since this chain has no Else.
                    If mCONCEPTOS("44Z").Cap1 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap1
                    ElseIf mCONCEPTOS("44Z").Cap2 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap2
                    ElseIf mCONCEPTOS("44Z").Cap3 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 500, 44A = 500 and 28 = 50 give 44Z = 1050.
                    mCONCEPTOS("44Z").Total = mCONCEPTOS("44").Total + mCONCEPTOS("44A").Total + mCONCEPTOS("28").Total
                End If


                ' The reset runs on both paths, so even a captured 44Z clears the three source
                ' totals; a second uncaptured call would find them zero and set 44Z to 0.
                mCONCEPTOS("44").Total = 0
                mCONCEPTOS("44A").Total = 0
                mCONCEPTOS("28").Total = 0


                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("44Z").Exento = 0.0
                ' Total is recorded as neither exempt nor taxable, and PGR1 is not fed.
                mCONCEPTOS("44Z").Gravado = 0


            Catch ex As Exception
                MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
            End Try

        End With

    End Function


    'VALES DE DESPENSA
    '#92
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Computes 45 from capture or from net paid days, caps it by a daily reference wage times
        ' those days, adds 02G and 02T shares, and records the exempt part in entry 49. The nested
        ' With blocks do not change any lookup, since each names its collection.
        With mPERIODO

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            '#052.a

                            Dim PAGADO_EN_NOMINA As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            ' Net paid days: DVIG + DVAC + SEPD + DPEND minus all DAUS days;
                            ' unlike p_45A_ComplementoVales, DIASO is not added back. Example: 15
                            ' + 0 + 0 + 0 - 2 = 13.
                            PAGADO_EN_NOMINA = PAGADO_EN_NOMINA - mCONCEPTOS("DAUS").Total

                            Dim PAGADO_ANUAL As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            PAGADO_ANUAL = PAGADO_ANUAL - mANUALES("DAUS").AcumuladoMensual

                            Dim PAGADO_HISTORIA As Double = PAGADO_EN_NOMINA + PAGADO_ANUAL
                            Dim DIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            '#052.b
                            Dim SALARIO_MINIMO_ZONA As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            '#052.c  '#034.b
                            Dim MAXIMO_ACUMULADO_VD_MENSUAL As Double = SALARIO_MINIMO_ZONA * PAGADO_EN_NOMINA

                            ' IMPORTE_VALE_DESPENSA collects the amount; PORCENTAJE_DEL_VALE stays
                            ' 0 on the captured path, because it is only assigned when 45 is not
                            ' captured.
                            Dim IMPORTE_VALE_DESPENSA As Double = 0
                            Dim PORCENTAJE_DEL_VALE As Double
                            Dim IMPORTE_0_29 As Double

                            'AJUSTES POR DIAS Y CANTIDADES CAPTURADAS MANUALMENTE
                            If mCONCEPTOS("45").Capturado Then

                                ' A capture uses Cap1 only; Cap1 = 0 gives a zero base rather than
                                ' the computed amount.
                                If mCONCEPTOS("45").Cap1 <> 0 Then
                                    IMPORTE_VALE_DESPENSA = mCONCEPTOS("45").Cap1
                                Else
                                    IMPORTE_VALE_DESPENSA = 0
                                End If
                            Else  'EN EL CASO DE OBTENER AL IMPORTE CALCULADO DE ACUERDO A LOS DIAS TRABAJADOS EN EL REARE
                                'PORCENTAJES DE VALE DE DESPENSA QUE POR SEXO PUEDE  SER DIFERENTE
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' The rate depends on the whole trimmed CategoriaFactor
                                    ' equalling "S", not just its first character as in
                                    ' p_42_FondoAhorro.
                                    PORCENTAJE_DEL_VALE = gPARAMS02.ValesDespensaSp
                                Else
                                    PORCENTAJE_DEL_VALE = gPARAMS02.ValesDespensaCp
                                End If

                                ' Example: daily wage 200, 13 days and rate 0.1 give 260.
                                IMPORTE_VALE_DESPENSA = mTRABAJADOR.SueldoDiario * PAGADO_EN_NOMINA * PORCENTAJE_DEL_VALE
                            End If

                            ' The cap is the reference wage times net paid days. Example:
                            ' reference 100 and 13 days give 1300, so 260 stays; 1500 would be cut
                            ' to 1300.
                            If IMPORTE_VALE_DESPENSA > MAXIMO_ACUMULADO_VD_MENSUAL Then
                                IMPORTE_VALE_DESPENSA = MAXIMO_ACUMULADO_VD_MENSUAL
                            End If


                            'VD POR ENES PROPORCIONAL A LOS DIAS TRABAJADOS
                            IMPORTE_VALE_DESPENSA = IMPORTE_VALE_DESPENSA + mCONCEPTOS("02G").Total * PORCENTAJE_DEL_VALE

                            'VD POR CINES PROPORCIONAL A LOS DIAS TRABAJADOS
                            IMPORTE_VALE_DESPENSA = IMPORTE_VALE_DESPENSA + mCONCEPTOS("02T").Total * PORCENTAJE_DEL_VALE
                            ' The 02G and 02T shares were added after the cap, so Total can exceed
                            ' MAXIMO_ACUMULADO_VD_MENSUAL; on the captured path they add nothing
                            ' because the rate is 0.
                            mCONCEPTOS("45").Total = IMPORTE_VALE_DESPENSA

                            'EXENCION DE VALES DE DESPENSA
                            IMPORTE_0_29 = IIf(mCONCEPTOS("45").Total <= MAXIMO_ACUMULADO_VD_MENSUAL, mCONCEPTOS("45").Total, MAXIMO_ACUMULADO_VD_MENSUAL)
                            ' Entry 49 holds the exempt part, the lesser of Total and the cap.
                            ' Example: Total 1400 against a cap of 1300 gives 49 = 1300 exempt and
                            ' a 45 Gravado of 100.
                            mCONCEPTOS("49").Total = IMPORTE_0_29
                            mCONCEPTOS("49").Exento = IMPORTE_0_29
                            mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("49").Exento

                        End With
                    End With
                End With

            Catch ex As Exception
                ' The message carries the worker key so the failing worker can be identified.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End With

    End Function


    '#048
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Entry 45A is nonzero only when captured: it is reset to 0, set to Cap1 when captured,
        ' then capped at a reference wage from GetSalarioMinimo_ times net paid days. The result
        ' feeds PGR1 and is fully taxable.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO


                            ' Reset first, so an uncaptured entry ends at 0 rather than keeping
                            ' its earlier Total.
                            mCONCEPTOS.Item("45A").Total = 0

                            ' LoadKardexBasico runs on every call, before the day counts and the
                            ' reference-wage lookup.
                            mTRABAJADOR.LoadKardexBasico()

                            'TOTAL DIAS MES
                            Dim DIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            'PAGADO EN NOMINA
                            Dim PAGADO_EN_NOMINA As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            ' Net paid days subtract DAUS but add back DIASO. Example: 15 + 0 + 0
                            ' + 0 - (2 - 1) = 14.
                            PAGADO_EN_NOMINA = PAGADO_EN_NOMINA - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)

                            'PAGADO ANUAL
                            Dim PAGADO_ANUAL As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            PAGADO_ANUAL = PAGADO_ANUAL - (mANUALES("DAUS").AcumuladoMensual + mANUALES("DIASO").AcumuladoMensual)

                            'PAGADO HASTA EL MES
                            Dim PAGADO_HISTORIA As Double = PAGADO_EN_NOMINA + PAGADO_ANUAL

                            ' The reference daily wage comes from GetSalarioMinimo_ for this
                            ' worker and period, not directly from gPARAMS02 as in
                            ' p_45_ValesDespensa.
                            Dim SMZ As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                            ' Example: 100 per day and 14 days give a cap of 1400.
                            Dim MONTO_MAXIMO_MENSUAL As Double = SMZ * PAGADO_EN_NOMINA

                            ' Floored at 0 when absences exceed paid days, so the cap can never
                            ' turn a capture into a negative total.
                            If MONTO_MAXIMO_MENSUAL < 0 Then MONTO_MAXIMO_MENSUAL = 0

                            ' Only Cap1 is used for a captured 45A.
                            If mCONCEPTOS.Item("45A").Capturado Then mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1

                            ' Example: Cap1 1600 against a cap of 1400 leaves 1400.
                            If mCONCEPTOS.Item("45A").Total > MONTO_MAXIMO_MENSUAL Then mCONCEPTOS.Item("45A").Total = MONTO_MAXIMO_MENSUAL

                            ' PGR1 receives the amount after the cap has been applied.
                            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("45A").Total
                            mCONCEPTOS("45A").Exento = 0.0
                            mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '#6
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Runs only when gPARAMS02.Subsidio_Incap is nonzero, and does not check Capturado.
        ' Capture fields are read in order: Cap1 as days at 40% of daily wage, Cap2 as days at the
        ' full daily wage, Cap3 as a direct amount. With all three zero, Total keeps its value.
        With mCONCEPTOS
            With mTRABAJADOR
                Try
                    If gPARAMS02.Subsidio_Incap Then

                        'Al 40% dentro de IMSS
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Example: daily wage 300 and Cap1 3 give 300 * 0.4 * 3 = 360.
                            mCONCEPTOS("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1

                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            ' Example: daily wage 300 and Cap2 3 give 900.
                            mCONCEPTOS("46").Total = (.SueldoDiario * mCONCEPTOS("46").Cap2)

                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                        End If

                        ' A parameter value of exactly 1 makes the whole amount taxable; any other
                        ' nonzero value makes it all exempt.
                        mCONCEPTOS("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS("46").Total)
                        mCONCEPTOS("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS("46").Total, 0)

                    End If

                Catch ex As Exception
                    MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
                End Try

            End With

        End With

    End Function
    '#55
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Unlike the 41D pattern, Capturado is not checked: the first nonzero of Cap1, Cap2, Cap3
        ' sets Total, and with all three zero Total is unchanged. The result is added to PGR1 and
        ' is fully taxable.
        With mCONCEPTOS

            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                End If

                ' Adds 50 to PGR1 on every call, even when Total was left unchanged above.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("50").Total
                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("50").Exento = 0.0
                mCONCEPTOS("50").Gravado = mCONCEPTOS("50").Total - mCONCEPTOS("50").Exento

            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try

        End With

    End Function

    '#70.B
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same steps as p_50_AJUSTE_SUELDOS_NETOS_, applied to entry 56B.
        With mCONCEPTOS

            Try

                'REGLA generica para conceptos PERIODICOS
                '(VER CLS_PERIODICOS.p_Total_Periodicos_ )
                'SI (capturado ENTONCES
                ' TOTAL=CAP1)

                If mCONCEPTOS("56B").Cap1 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                ElseIf mCONCEPTOS("56B").Cap2 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap2
                ElseIf mCONCEPTOS("56B").Cap3 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap3
                End If
                ' 56B feeds PGR1 like the other periodic entries in this class.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("56B").Total
                'REGLA para asignar importes EXENTO (ej. dias trabajados con limites de exencion)
                'SI (tiene REGLA ENTONCES
                '   EXENTO= calculo exento )

                'REGLA para asignar el TOTAL GRAVADO
                'GRAVADO = TOTAL - EXENTO
                mCONCEPTOS("56B").Exento = 0.0
                mCONCEPTOS("56B").Gravado = mCONCEPTOS("56B").Total - mCONCEPTOS("56B").Exento

            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Fills 51B from marginal tax rates: for each of 08A, 31 (net of EX31) and 31A whose
    ''' Reglamento is 86, the annual amount becomes a monthly share, the extra ISPT that share adds
    ''' on top of 30 days of wage is divided by the share, and that rate is applied back to the
    ''' annual amount. A captured 51B uses Cap1 instead. Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Monthly income is always 30 days of daily wage, regardless of the month's
                ' length.
                Dim INGRESO_MENSUAL As Double = mTRABAJADOR.SueldoDiario * 30

                Dim INGRESO_antesCESP As Double = 0
                Dim INGRESO_conCESP As Double = 0
                Dim BASE_ANUAL As Double
                Dim PTU_MES As Double
                Dim ISPT_antesCESP As Double
                Dim ISPT_conCESP As Double
                Dim tasa_ISPT_conCESP As Double
                Dim tasa_ISPT_antesCESP As Double
                Dim ISPT_conCESP_con_PTU As Double
                Dim ISPT_antesCESP_con_PTU As Double
                Dim INGRESO_conCESP_con_PTU As Double

                ' IMPUESTOS_antesCESP holds the tax on the wage alone; IMPUESTOS_conCESP is
                ' recalculated for each case, and its ISPT is read right after each call, before
                ' the next call replaces it.
                Dim IMPUESTOS_antesCESP As New CLS_IMPUESTOS
                Dim IMPUESTOS_conCESP As New CLS_IMPUESTOS
                Dim IMPUESTOS_conCESP_con_PTU As New CLS_IMPUESTOS


                ' The baseline tax is computed once and subtracted in all three cases below.
                IMPUESTOS_antesCESP.CalculoReglamento113_(INGRESO_MENSUAL)

                If mCONCEPTOS("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                Else
                    If mCONCEPTOS("08A").Reglamento = 86 Then  'PTU
                        BASE_ANUAL = mCONCEPTOS("08A").Total
                        ' The annual amount is spread over 365 days and scaled to a 30.4-day
                        ' month. Example: 3650 gives 3650 / 365 * 30.4 = 304.
                        PTU_MES = BASE_ANUAL / 365 * 30.4
                        INGRESO_conCESP_con_PTU = INGRESO_MENSUAL + PTU_MES
                        IMPUESTOS_conCESP.CalculoReglamento113_(INGRESO_conCESP_con_PTU)

                        'ISPT_conCESP 
                        ISPT_conCESP = IMPUESTOS_conCESP.ISPT - IMPUESTOS_antesCESP.ISPT

                        ' Marginal rate = extra tax / monthly share. Example: extra ISPT 60.8 on a
                        ' share of 304 gives 0.2, and 3650 * 0.2 = 730. The check avoids dividing
                        ' by zero when the annual amount is 0.
                        If PTU_MES <> 0 Then
                            tasa_ISPT_conCESP = ISPT_conCESP / PTU_MES
                            ' The 08A result is assigned to INGRESO_conCESP, while 31 and 31A
                            ' below add into INGRESO_antesCESP; both are summed into 51B at the
                            ' end.
                            INGRESO_conCESP = BASE_ANUAL * tasa_ISPT_conCESP
                        Else
                            INGRESO_conCESP = 0
                        End If
                    Else
                        INGRESO_conCESP = 0
                    End If

                    'ISPT_
                    If mCONCEPTOS("31").Reglamento = 86 Then
                        ' Only the part of 31 not covered by EX31 is used. Example: 31 = 5000 and
                        ' EX31 = 1500 give a base of 3500.
                        BASE_ANUAL = (mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total)
                        PTU_MES = BASE_ANUAL / 365 * 30.4
                        INGRESO_conCESP_con_PTU = INGRESO_MENSUAL + PTU_MES
                        IMPUESTOS_conCESP.CalculoReglamento113_(INGRESO_conCESP_con_PTU)

                        'ISPT_conCESP 
                        ISPT_conCESP = IMPUESTOS_conCESP.ISPT - IMPUESTOS_antesCESP.ISPT

                        If PTU_MES <> 0 Then
                            tasa_ISPT_conCESP = ISPT_conCESP / PTU_MES
                            INGRESO_antesCESP += BASE_ANUAL * tasa_ISPT_conCESP
                        Else
                            INGRESO_antesCESP += 0
                        End If

                    Else
                        INGRESO_antesCESP += 0
                    End If

                    ' 31A uses its full Total, with no exempt deduction.
                    If mCONCEPTOS("31A").Reglamento = 86 Then
                        BASE_ANUAL = mCONCEPTOS("31A").Total
                        PTU_MES = BASE_ANUAL / 365 * 30.4
                        INGRESO_conCESP_con_PTU = INGRESO_MENSUAL + PTU_MES
                        IMPUESTOS_conCESP.CalculoReglamento113_(INGRESO_conCESP_con_PTU)

                        'ISPT_conCESP 
                        ISPT_conCESP = IMPUESTOS_conCESP.ISPT - IMPUESTOS_antesCESP.ISPT

                        If PTU_MES <> 0 Then
                            tasa_ISPT_conCESP = ISPT_conCESP / PTU_MES
                            INGRESO_antesCESP += BASE_ANUAL * tasa_ISPT_conCESP
                        Else
                            INGRESO_antesCESP += 0
                        End If

                    Else
                        INGRESO_antesCESP += 0
                    End If

                    ' Example: 730 from 08A plus 400 from 31 and nothing from 31A give 51B = 1130.
                    mCONCEPTOS("51B").Total = INGRESO_antesCESP + INGRESO_conCESP
                    ' A negative sum is clamped to 0, so 51B is never below zero when computed.
                    If mCONCEPTOS("51B").Total < 0 Then mCONCEPTOS("51B").Total = 0
                End If


            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try

        End With
    End Function

#End Region

End Class
