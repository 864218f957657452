' Computes individual payroll earnings concepts for one worker and one period by reading and
' writing entries of the keyed concept collection it is given, along with annual accumulations,
' balances and the global parameter object gPARAMS02. Most routines share one shape: a captured
' entry (Capturado with Cap1, Cap2 or Cap3) overrides the computed value, then Total, Exento and
' Gravado are set, and several routines add their Total into the shared PGR1 entry or add exempt
' amounts into EXEN. The routines return no value, and all results live in the mutated collection.
' The caller's order therefore matters: 44Z must run after 44, 44A and 28, and the 51B routine
' reads the totals of 08A, 31 and 31A. Any exception is shown in a message box and swallowed,
' leaving entries as far as they had been updated.
Imports System.Windows.Forms
Partial Public Class CLS_BELRETRO

    Implements I_FORMULARIO

#Region "CONCEPTOS PERCEPCIONES"

    ''' <summary>
    ''' When the entry is flagged Capturado, the captured Cap1 becomes the 41D amount; otherwise the
    ''' entry keeps whatever Total it already carries, and in both cases the whole amount is
    ''' taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                ' PGR1 is a running sum fed by several routines here, so each routine must run
                ' once per calculation; running it twice adds the same Total again.
                .Item("PGR1").Total += .Item("41D").Total
                ' Exento is forced to zero, so Gravado equals Total; for example, a captured 1500
                ' yields Gravado 1500.
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            ' The error is only displayed; the caller is not told, and entries keep whatever was
            ' written before the failure.
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same captured-or-keep pattern as 41D to entry 41E, with the full amount taxable
    ''' and added into PGR1.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' MOD_CALCULO "F" changes the rules: previous DVAC days are dropped from the day counts, and
    ''' unless entry 42 is flagged IsFiniquito, the amount is zeroed and the captured fields are
    ''' cleared.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal MOD_CALCULO As String _
                        )

        Try
            Dim gActual As CLS_PERIODO = mPERIODO
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' IIf evaluates both parameter reads before choosing; AplicaUma "SI" picks UMA_Diario,
            ' and anything else, including a blank, picks SalarioMinimoDf.
            Dim mTopeFondo As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AjusteIncapAcumulado As Double = gCONCEPTOS.Item("DVAC").Total 'incapacidades previas
            If MOD_CALCULO = "F" Then AjusteIncapAcumulado = 0
            ' The ceiling is daily value × 30 × 10 × 0.13, turned into a per-day figure and
            ' multiplied by paid days. With a daily value of 100: 100×30×10×0.13 = 3900, /30 = 130
            ' per day, and 15 days give a ceiling of 1950.
            Dim IMSS As Double = mTopeFondo * 30 * 10 * 0.13 'IMSS Parte obrero con tope
            IMSS = (IMSS / 30) * (gCONCEPTOS.Item("DNOM").Total + AjusteIncapAcumulado + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total)
            Dim mDIAS As Integer = gActual.Dias
            Dim mDiasConf As Double
            Dim mMONTO As Double
            Dim mIncap As Double = 0
            Dim mFaltas As Double = 0

            ' A captured entry takes Cap1 as it stands when it is non-zero, and zero otherwise. It
            ' skips the day calculation and the ceiling applied on the computed path, so captured
            ' amounts are never capped.
            If mCONCEPTOS.Item("42").Capturado Then

                If mCONCEPTOS.Item("42").Cap1 <> 0 Then mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1 : mMONTO = mCONCEPTOS.Item("42").Total Else mMONTO = 0 : mCONCEPTOS.Item("42").Total = mMONTO

                ' In "F" mode, an entry not flagged IsFiniquito is wiped, including Capturado, so
                ' a later run treats it as not captured.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then mMONTO = 0 : mCONCEPTOS.Item("42").Cap1 = mMONTO : mCONCEPTOS.Item("42").Cap2 = mMONTO : mCONCEPTOS.Item("42").Cap3 = mMONTO : mCONCEPTOS.Item("42").Total = mMONTO : mCONCEPTOS.Item("42").Capturado = False

                gCONCEPTOS.Item("42").Exento = mMONTO
                gCONCEPTOS.Item("42").Gravado = gCONCEPTOS.Item("42").Total - gCONCEPTOS.Item("42").Exento

            Else

                ' InStr returns a positive position on a match, which If treats as True. The key
                ' is wrapped in commas, so the parameter list must be comma-delimited with a
                ' leading and a trailing comma, for example ",10,20,". A match leaves the function
                ' before anything is written, so 42, EX42 and EXEN keep their prior values.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & pTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & pTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                mDiasConf = gCONCEPTOS.Item("DVIG").Total + AjusteIncapAcumulado + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total
                ' Incapacity and related days are added back to the worked days so they still earn
                ' the contribution.
                mIncap = AjusteIncapAcumulado + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("SEPD").Total
                ' Net absences are DAUS minus DIASO. For example, DVIG 15, mIncap 2, DAUS 3 and
                ' DIASO 1 give 15 + 2 − 2 = 15 days, and a negative result is floored to zero on
                ' the next line.
                mFaltas = gCONCEPTOS.Item("DAUS").Total - gCONCEPTOS.Item("DIASO").Total
                mDiasConf = gCONCEPTOS.Item("DVIG").Total + mIncap - mFaltas
                If mDiasConf <= 0 Then mDiasConf = 0

                Dim FondoAhorro As Double
                ' Only the first character of the trimmed TipoTrabajador decides the rate: "S"
                ' picks FondoAhorroSp, and any other value picks FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then FondoAhorro = gPARAMS02.FondoAhorroSp Else FondoAhorro = gPARAMS02.FondoAhorroCp
                ' For example, a daily salary of 200, 15 days and a factor of 0.05 give 150.
                mMONTO = pTRABAJADOR.SueldoDiario * mDiasConf * FondoAhorro

                ' Cap1 stores the day count rather than an amount, so a computed entry shows the
                ' days used.
                gCONCEPTOS.Item("42").Cap1 = mDiasConf
                gCONCEPTOS.Item("42").Total = mMONTO

                ' This runs after Total was written, so in "F" mode a non-finiquito entry is reset
                ' even after being computed.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then mMONTO = 0 : mCONCEPTOS.Item("42").Cap1 = mMONTO : mCONCEPTOS.Item("42").Cap2 = mMONTO : mCONCEPTOS.Item("42").Cap3 = mMONTO : mCONCEPTOS.Item("42").Total = mMONTO : mCONCEPTOS.Item("42").Capturado = False

                ' This caps only the local amount, and Total is overwritten with it below. For
                ' example, 2100 against a ceiling of 1950 ends as 1950.
                If mMONTO > IMSS Then mMONTO = IMSS
            End If

            ' Both branches converge here: the same amount goes to 42 and EX42 and is added to the
            ' running EXEN sum.
            gCONCEPTOS.Item("42").Total = mMONTO
            gCONCEPTOS.Item("EX42").Total = mMONTO
            gCONCEPTOS.Item("EXEN").Total += gCONCEPTOS.Item("EX42").Total

            ' Exento equals Total, so Gravado always ends at zero and the amount is treated as
            ' fully exempt.
            gCONCEPTOS.Item("42").Exento = mMONTO
            gCONCEPTOS.Item("42").Gravado = gCONCEPTOS.Item("42").Total - gCONCEPTOS.Item("42").Exento

            ' For TipoNomina 6, the exemption is removed from EXEN before EX42 is zeroed;
            ' reversing these steps would subtract zero and leave EXEN inflated.
            If gActual.TipoNomina = 6 Then
                gCONCEPTOS.Item("EXEN").Total -= gCONCEPTOS.Item("EX42").Total
                gCONCEPTOS.Item("42").Total = 0
                gCONCEPTOS.Item("EX42").Total = 0
                gCONCEPTOS.Item("42").Exento = 0
                gCONCEPTOS.Item("42").Gravado = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        ' A captured entry uses the first non-zero of Cap1, Cap2 and Cap3, or zero if all three
        ' are zero; an uncaptured entry keeps its Total. Both Exento and Gravado are zeroed, and
        ' nothing is added to PGR1.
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
    ''' Follows the captured Cap1 pattern, with the amount fully taxable and added into PGR1.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes Total of entry 43, so whichever runs later
    ''' decides the value.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            )
        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS.Item("44")

                ' A captured entry takes the first non-zero Cap field. An uncaptured entry takes
                ' the Saldo of balance 54 when that balance exists; otherwise Total is left as it
                ' was.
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
                    If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If

                ' Both Exento and Gravado are set to zero, so the amount counts toward neither the
                ' taxable nor the exempt side.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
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
                    ' Works like the 44 routine but reads balance 54A and writes entry 44A.
                    If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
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
                    ' The annual accumulation of 54 less half of the current Total of 71; for
                    ' example, 1000 − 200/2 = 900. Exento and Gravado are not touched here.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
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
                    ' Uses the same formula as the worker liquidation, also based on entries 54
                    ' and 71, but stores the result under 43A.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )

        Try
            With mCONCEPTOS
                ' If all three captured fields are zero, Total keeps its previous value rather
                ' than being reset.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' An uncaptured entry combines the three parts; for example, 500 + 300 + 50 =
                    ' 850. This is why 44, 44A and 28 must be computed before this routine runs.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The parts are zeroed after being combined so the amount is reported only once,
                ' under 44Z. When not captured, a second run would produce zero.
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

    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        ' Declared outside Try so the Catch can show the worker's key.
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim gActual As CLS_PERIODO = mPERIODO
            pTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Paid days in the period are the DVIG, DVAC, SEPD and DPEND days, less DAUS absences.
            Dim mDias As Double = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total
            mDias -= gCONCEPTOS.Item("DAUS").Total
            Dim mDiasAcumulado As Double = aCONCEPTOS.Item("DVIG").AcumuladoMensual + aCONCEPTOS.Item("DVAC").AcumuladoMensual + aCONCEPTOS.Item("SEPD").AcumuladoMensual + aCONCEPTOS.Item("DPEND").AcumuladoMensual
            mDiasAcumulado -= aCONCEPTOS.Item("DAUS").AcumuladoMensual
            Dim mTotalDias As Double = mDias + mDiasAcumulado

            Dim DiasCalend As Integer = Date.DaysInMonth(Year(gActual.FechaInicial), Month(gActual.FechaInicial))

            ' When Exento_UMA is true, UMA_Diario is the daily ceiling; otherwise SalarioMinimoDf
            ' is used. Either value is multiplied by paid days.
            Dim mTopeVales As Double = IIf(gCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTopeMensual As Double = mTopeVales * mDias
            Dim mTopeVales2 As Double = 0

            ' A captured entry uses Cap1 as the amount, or zero if Cap1 is zero. Otherwise, a
            ' daily rate is multiplied by paid days: ValesDespensaSc when CategoriaFactor is "S",
            ' and ValesDespensaCc for any other value.
            If gCONCEPTOS.Item("45").Capturado Then
                If gCONCEPTOS.Item("45").Cap1 <> 0 Then
                    mTopeVales2 = gCONCEPTOS.Item("45").Cap1
                Else
                    mTopeVales2 = 0
                End If
            Else
                mTopeVales2 = IIf(pTRABAJADOR.CategoriaFactor = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc) * mDias
            End If
            ' For example, a ceiling of 100 × 14 days gives 1400, so a rate of 120 × 14 = 1680 is
            ' cut to 1400.
            If mTopeVales2 > mTopeMensual Then mTopeVales2 = mTopeMensual

            mTopeVales2 += gCONCEPTOS.Item("02G").Total * 0
            mTopeVales2 += gCONCEPTOS.Item("02T").Total * 0


            gCONCEPTOS.Item("45").Total = mTopeVales2
            Dim EXENTO As Double
            ' The amount was already capped at mTopeMensual, so EXENTO normally equals Total.
            ' Entry 49 then receives the whole amount as exempt, and Gravado of 45 comes out zero.
            EXENTO = IIf(gCONCEPTOS.Item("45").Total <= mTopeMensual, gCONCEPTOS.Item("45").Total, mTopeMensual)
            gCONCEPTOS.Item("49").Total = EXENTO
            gCONCEPTOS.Item("49").Exento = EXENTO


            gCONCEPTOS.Item("45").Gravado = gCONCEPTOS.Item("45").Total - gCONCEPTOS.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        Try

            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim gActual As CLS_PERIODO = mPERIODO
                ' Total is reset first, so an uncaptured entry always ends at zero; only a
                ' captured Cap1 can produce an amount.
                .Item("45A").Total = 0
                ' Called on the worker before the day counts; the rest of this routine reads only
                ' concept entries.
                pTRABAJADOR.LoadKardexBasico()

                Dim diascalend As Double = Date.DaysInMonth(Year(gActual.FechaInicial), Month(gActual.FechaInicial))

                Dim Dias_Laborados As Double
                Dias_Laborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                Dias_Laborados += .Item("DPEND").Total
                ' Subtracting (DAUS − DIASO) means DIASO days are added back; for example, 15 − (2
                ' − 1) = 14 days.
                Dias_Laborados -= .Item("DAUS").Total - .Item("DIASO").Total

                Dim Dias_Laborados_Acumulados As Double
                Dias_Laborados_Acumulados = aCONCEPTOS.Item("DVIG").AcumuladoMensual + aCONCEPTOS.Item("DVAC").AcumuladoMensual + aCONCEPTOS.Item("SEPD").AcumuladoMensual
                Dias_Laborados_Acumulados += aCONCEPTOS.Item("DPEND").AcumuladoMensual

                Dias_Laborados_Acumulados -= aCONCEPTOS.Item("DAUS").AcumuladoMensual + aCONCEPTOS.Item("DIASO").AcumuladoMensual

                Dim Dias_Laborados_Mes As Double
                Dim mAsistenciaDias As Double

                Dias_Laborados_Mes = Dias_Laborados + Dias_Laborados_Acumulados

                Dim mTopeVales As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The ceiling is daily value × days, floored at zero when the day count is
                ' negative. For example, 100 × 14 = 1400, so a captured 1600 is cut to 1400.
                mAsistenciaDias = mTopeVales * Dias_Laborados
                If mAsistenciaDias < 0 Then mAsistenciaDias = 0

                If .Item("45A").Capturado Then .Item("45A").Total = .Item("45A").Cap1
                If .Item("45A").Total > mAsistenciaDias Then
                    .Item("45A").Total = mAsistenciaDias
                End If
                ' The whole capped amount is taxable and added into PGR1.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' A Subsidio_Incap of 0 disables the routine and leaves entry 46 untouched.
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 holds days paid at 40% of the daily salary (for example, 300 × 0.4 × 3
                    ' = 360), Cap2 holds days at full salary, and Cap3 holds a fixed amount. If
                    ' all three are zero, the prior Total is kept.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = pTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = pTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Mode 1 makes the amount taxable and mode 2 makes it exempt. Any other
                    ' non-zero mode computes Total but leaves Exento and Gravado as they were.
                    ' Unlike most earnings here, 46 is not added to PGR1.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Try
            With mCONCEPTOS
                ' There is no Capturado check, so the first non-zero of Cap1, Cap2 and Cap3 is
                ' used directly. If all three are zero, the prior Total is kept and still added to
                ' PGR1.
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
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        )
        Try
            With mCONCEPTOS

                ' Uses the same first-non-zero pattern as 50; the amount is fully taxable and
                ' added into PGR1.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )
        Try
            With mCONCEPTOS
                Dim t_dias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base is always 30 days of daily salary, whatever the length of the
                ' calendar month.
                Dim base_mes As Double = mTRABAJADOR.SueldoDiario * 30
                Dim impuesto_mensual As Double
                Dim impuesto86 As Double
                Dim base_86 As Double

                Dim PERCEPCION As Double
                Dim ISR_AFECTADO As Double
                Dim TASA_REGLAMENTO86 As Double
                Dim IMPUESTO_REGLAMENTO86 As Double
                Dim nImp As New CLS_IMPUESTOS
                Dim nImpNPTU As New CLS_IMPUESTOS
                Dim nImp86 As New CLS_IMPUESTOS

                impuesto_mensual = 0
                impuesto86 = 0
                ' Computes the tax on the base alone. Each later figure is the extra tax that
                ' appears when a monthly share of a payment is added on top of this base.
                nImp.CalculoReglamento113SinSubsEmp_(base_mes)

                ' A captured 51B takes Cap1 as it stands and skips the whole calculation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    '----------------------- Calculo del impuesto por concepto "08A" Utilidades --------------------------

                    If .Item("08A").Reglamento = 86 Then
                        PERCEPCION = .Item("08A").Total
                        ' The monthly share is the annual amount / 365 × 30.4, so 36500 gives
                        ' 3040. If the tax on the base is 1000 and on base + 3040 is 1600, the
                        ' rate is 600 / 3040 ≈ 0.1974 and the tax is 36500 × 0.1974 ≈ 7204.
                        base_86 = PERCEPCION / 365 * 30.4
                        ISR_AFECTADO = base_mes + base_86
                        nImpNPTU.CalculoReglamento113SinSubsEmp_(ISR_AFECTADO)
                        IMPUESTO_REGLAMENTO86 = nImpNPTU.ISPT - nImp.ISPT
                        ' The guard avoids dividing by zero when the payment is zero.
                        If base_86 <> 0 Then
                            TASA_REGLAMENTO86 = IMPUESTO_REGLAMENTO86 / base_86
                            impuesto86 = PERCEPCION * TASA_REGLAMENTO86
                        Else
                            impuesto86 = 0
                        End If
                    Else
                        impuesto86 = 0
                    End If

                    '-----------------------------------------------------------------------------------------------------
                    '----------------------- Calculo del impuesto por conceptos distintos a "08A" Utilidades -------------

                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part above EX31 enters the calculation, while 31A uses
                        ' its full Total.
                        PERCEPCION = .Item("31").Total - .Item("EX31").Total
                        base_86 = PERCEPCION / 365 * 30.4
                        ISR_AFECTADO = base_mes + base_86
                        ' nImpNPTU is reused for each concept, but it is recomputed before ISPT is
                        ' read, so results do not carry over between concepts.
                        nImpNPTU.CalculoReglamento113SinSubsEmp_(ISR_AFECTADO)
                        IMPUESTO_REGLAMENTO86 = nImpNPTU.ISPT - nImp.ISPT
                        If base_86 <> 0 Then
                            TASA_REGLAMENTO86 = IMPUESTO_REGLAMENTO86 / base_86
                            impuesto_mensual += PERCEPCION * TASA_REGLAMENTO86
                        Else
                            impuesto_mensual += 0
                        End If
                    Else
                        impuesto_mensual += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        PERCEPCION = .Item("31A").Total
                        base_86 = PERCEPCION / 365 * 30.4
                        ISR_AFECTADO = base_mes + base_86
                        nImpNPTU.CalculoReglamento113SinSubsEmp_(ISR_AFECTADO)
                        IMPUESTO_REGLAMENTO86 = nImpNPTU.ISPT - nImp.ISPT
                        If base_86 <> 0 Then
                            TASA_REGLAMENTO86 = IMPUESTO_REGLAMENTO86 / base_86
                            impuesto_mensual += PERCEPCION * TASA_REGLAMENTO86
                        Else
                            impuesto_mensual += 0
                        End If
                    Else
                        impuesto_mensual += 0
                    End If

                    '-----------------------------------------------------------------------------------------------------

                    .Item("51B").Total = impuesto_mensual + impuesto86
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
