' Computes, for one worker and one period, the Total, Exento and Gravado values of concept entries
' held in mCONCEPTOS under string codes. Each value comes either from manually captured amounts
' (Cap1 to Cap3 when Capturado is set) or from rules over the worker's data, day counters such as
' DVIG, DAUS and DIASO, period data, saved balances and parameters in gPARAMS02. Several methods
' write to shared accumulators (PGR1, PSGR, EX44), so calling one twice adds its amount twice.
' Several methods also read or overwrite other codes (40B, 53E, 13, 44, 44A, 28), so the order of
' calls matters. Any exception is shown in a message box, and updates already made stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured entry takes Cap2 when it is nonzero and Cap1 otherwise; for example, Cap1 150
    ''' with Cap2 0 gives 150, and Cap2 200 gives 200. An entry that is not captured keeps whatever
    ''' Total it already had. That Total is then copied to 53E and added to PGR1, and all of it
    ''' counts as Gravado.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' 53E is overwritten, not accumulated, and this happens even when 41A was not
                ' captured.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is a running sum that every call increases, so each concept must be
                ' processed once per run.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only Cap1 counts when the entry is captured. Otherwise an amount is filled in only for
    ''' company "005" with branch "005", and every other worker keeps the prior Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mCONCEPTOS
                ' Inside this nested With, a leading dot refers to the worker, which is why every
                ' concept access names mCONCEPTOS explicitly.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    Else
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            ' This reads Cap1 of 40B, not its Total, so the result does not depend
                            ' on whether p_41C has already written 40B.
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End If
                End With
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is treated as a number of days and multiplied by SueldoDiario; for example,
    ''' 2 days at 300 gives 600. When the entry is not captured, only the worker filter below
    ''' produces an amount. 40B is mirrored from 41C, with Exento 0, only in these two branches;
    ''' otherwise 40B is left untouched.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    Else
                        ' Every condition must hold: company 002, CategoriaFactor "S", type SNA or
                        ' SPA, and department 304 or 1022.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' A mismatch between DAUS and DIASO, or any DIASR, cancels the day's
                            ' pay. For example, DAUS 3 with DIASO 3 and DIASR 0 keeps
                            ' SueldoDiario, while DAUS 3 with DIASO 2 gives 0.
                            Dim DIFERENCIA As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If DIFERENCIA <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            ' 40B is copied only after the possible zeroing, so it carries the
                            ' final amount.
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End If
                End With
                ' PGR1 is increased in all cases, including by a Total that was left over from
                ' before when neither branch ran.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as 41E: a captured Cap1 becomes the Total, the Total is added to PGR1, and all
    ''' of it is Gravado.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical rule to 41D, applied to code 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42 and its exempt share, using two limits: TOPE_APORTE caps the amount, and
    ''' TOPE_INFERIOR caps the exempt part by what remains of the monthly allowance. MOD_CALCULO "F"
    ''' drops DVAC from the day counts and clears concept 42 unless it is flagged IsFiniquito.
    ''' Listed departments or positions leave the method early, and TipoNomina 6 zeroes everything.
    ''' For company 001 workers with COMP_EJECUTIVA, the amount is then taken out of concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal MOD_CALCULO As String _
         )
        Dim DFahorroVacaciones As Double = 0
        Dim DfahorroVacaciones_Finiquito As Double = 0
        Try
            With mPERIODO
                ' The base for the amount cap and the base for the exempt cap are chosen by
                ' separate flags, AplicaUma ("SI") and Exento_UMA, so they can differ.
                Dim SALARIO_MINIMO As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TOPE_INFERIOR As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim TOPE_APORTE As Double
                        Dim DIAS_APORTE As Integer
                        Dim DiasVac_Finiquito As Double = .Item("DVAC").Total

                        ' In mode "F", vacation days are excluded from both the cap's day count
                        ' and the worked-day count.
                        If MOD_CALCULO = "F" Then DiasVac_Finiquito = 0

                        ' The monthly cap is 13% of ten times a 30-day base; a base of 100 gives
                        ' 100*30*10*0.13 = 3900.
                        TOPE_APORTE = SALARIO_MINIMO * 30 * 10 * 0.13
                        ' The cap is prorated by day. 3900/30 = 130 per day, so DNOM 15 with the
                        ' other counters at 0 gives a cap of 1950.
                        TOPE_APORTE = (TOPE_APORTE / 30) * _
                                   (.Item("DNOM").Total + _
                                    DiasVac_Finiquito + _
                                    .Item("SEPD").Total + _
                                    .Item("DPEND").Total + _
                                    .Item("DIASO").Total _
                                    )

                        ' The same monthly formula gives the exempt ceiling, minus what EX42 has
                        ' already exempted this month, with a floor of 0. For example, 3900 minus
                        ' 3000 already accumulated leaves 900.
                        TOPE_INFERIOR = TOPE_INFERIOR * 30 * 10 * 0.13
                        TOPE_INFERIOR = TOPE_INFERIOR - mANUALES.Item("EX42").AcumuladoMensual
                        TOPE_INFERIOR = IIf(TOPE_INFERIOR <= 0, 0, TOPE_INFERIOR)
                        DIAS_APORTE = mPERIODO.Dias

                        Dim IMPORTE_APORTE As Double
                        ' A captured amount is taken as is: the whole of it is recorded as Exento,
                        ' without applying TOPE_APORTE or TOPE_INFERIOR.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                IMPORTE_APORTE = mCONCEPTOS.Item("42").Total
                            Else
                                IMPORTE_APORTE = 0
                                mCONCEPTOS.Item("42").Total = IMPORTE_APORTE
                            End If
                            ' Clearing all caps and Capturado means the concept pays nothing in
                            ' mode "F" unless it is flagged IsFiniquito.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                IMPORTE_APORTE = 0
                                mCONCEPTOS.Item("42").Cap1 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Cap2 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Cap3 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Total = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            .Item("42").Exento = IMPORTE_APORTE
                        Else
                            ' The worker's key is wrapped in commas, so the parameter list must
                            ' hold comma-delimited keys, and "30" cannot match "304". Exiting
                            ' skips every later step, including the TipoNomina 6 zeroing and EX42,
                            ' so concept 42 keeps its previous values.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            Dim SALARIOS_INTEGRADOS As Double = .Item("DVIG").Total + _
                                                                DiasVac_Finiquito + _
                                                                .Item("SEPD").Total + _
                                                                .Item("DPEND").Total

                            ''VACACIONES EN FINIQUITO NO CONSIDERAR
                            DFahorroVacaciones = (DiasVac_Finiquito + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total)

                            ' The gap between DAUS and DIASO is subtracted from the paid days.
                            Dim DIASINC As Double = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Example: DVIG 15, DAUS 2, DIASO 0 and every other counter 0 gives 15
                            ' + 0 - 2 = 13 days. Note that DVIG is used here while the cap above
                            ' uses DNOM.
                            SALARIOS_INTEGRADOS = .Item("DVIG").Total + DFahorroVacaciones - DIASINC
                            If SALARIOS_INTEGRADOS <= 0 Then
                                SALARIOS_INTEGRADOS = 0
                            End If

                            Dim PORCENTAJE_APORTE As Double
                            ' Only the first character of the trimmed worker type selects the
                            ' rate: "S" uses FondoAhorroSp, and anything else uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE_APORTE = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE_APORTE = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: SueldoDiario 400 for 13 days at a rate of 0.13 gives 676.
                            IMPORTE_APORTE = mTRABAJADOR.SueldoDiario * SALARIOS_INTEGRADOS * PORCENTAJE_APORTE
                            ' On this path, Cap1 stores the day count rather than an amount.
                            .Item("42").Cap1 = SALARIOS_INTEGRADOS
                            .Item("42").Total = IMPORTE_APORTE
                            'por finiquitos
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                IMPORTE_APORTE = 0
                                mCONCEPTOS.Item("42").Cap1 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Cap2 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Cap3 = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Total = IMPORTE_APORTE
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            If IMPORTE_APORTE > TOPE_APORTE Then IMPORTE_APORTE = TOPE_APORTE
                            ' Exento is the smaller of the amount and the remaining allowance. For
                            ' example, 676 against 900 gives 676, and against 500 gives 500.
                            If IMPORTE_APORTE > TOPE_INFERIOR Then
                                .Item("42").Exento = TOPE_INFERIOR
                            Else
                                .Item("42").Exento = IMPORTE_APORTE
                            End If
                        End If
                        .Item("42").Total = IMPORTE_APORTE
                        ' EX42 mirrors Exento so that later runs can accumulate it into the
                        ' monthly EX42 figure used above.
                        .Item("EX42").Total = .Item("42").Exento

                        ' Only the taxed remainder (Total - EX42) feeds PSGR.
                        If mPERIODO.TipoNomina <> 6 Then .Item("PSGR").Total = .Item("PSGR").Total + (.Item("42").Total - .Item("EX42").Total)
                        ' For TipoNomina 6 nothing is reported for 42, and PSGR receives nothing
                        ' from it above.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If
                        ' Only the first matching extras row is used, and a DBNull COMP_EJECUTIVA
                        ' counts as False.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim ROW_EXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            Dim COMP_EJECUTIVA As Boolean = False
                            If ROW_EXTRAS.Length > 0 Then
                                COMP_EJECUTIVA = IIf(Not IsDBNull(ROW_EXTRAS(0).Item("COMP_EJECUTIVA")), ROW_EXTRAS(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            ' Concept 13 is reduced only when it is positive, and it becomes fully
                            ' taxed. Under TipoNomina 6 the 42 Total is 0, so 13 is left
                            ' unchanged.
                            If COMP_EJECUTIVA = True Then
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total = .Item("13").Total - .Item("42").Total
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
Salir:
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 wins, and all zeros give 0. An entry that is not
    ''' captured keeps its Total. Both Exento and Gravado are forced to 0, and no accumulator is
    ''' touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Dim concepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                concepto = .Item("42A")
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0 Then
                        concepto.Total = concepto.Cap3
                    Else : concepto.Total = 0
                    End If
                End If
                concepto.Exento = 0
                concepto.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes only three arguments, unlike its siblings. Like p_43_LiquidacionFondoAhorroTrabajador
    ''' it assigns the Total of code 43, so the one that runs later determines the value, and this
    ''' one also adds to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes the first nonzero cap, and on that path Exento and Gravado are not
    ''' set here. Otherwise the saved balance "54" becomes a fully exempt Total, which is also added
    ''' to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador( _
            mTRABAJADOR As CLS_TRABAJADORc, _
            mPERIODO As CLS_PERIODO, _
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            mANUALES As CLS_COLLECTION_CONCEPTOS, _
            mSALDOS As CLS_SALDOS_COLLECTION, _
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
            )
        Dim concepto As CLS_CONCEPTO
        Try
            With mANUALES
                With mTRABAJADOR
                    concepto = mCONCEPTOS.Item("44")
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else : concepto.Total = 0
                        End If
                    Else
                        ' With no "54" balance, nothing changes: Total keeps its prior value and
                        ' EX44 is not increased.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            concepto.Total = mSALDOS.Item("54").Saldo
                            concepto.Exento = concepto.Total
                            concepto.Gravado = 0
                            With mCONCEPTOS
                                .Item("EX44").Total = .Item("EX44").Total + concepto.Total
                            End With


                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 using balance "54A". Both methods add to the same EX44, so after both run it
    ''' holds the sum of the two balances.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Dim concepto As CLS_CONCEPTO
        Try
            With mANUALES
                With mTRABAJADOR
                    concepto = mCONCEPTOS.Item("44A")
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else : concepto.Total = 0
                        End If
                    Else
                        If mSALDOS.Item("54A") IsNot Nothing Then
                            concepto.Total = mSALDOS.Item("54A").Saldo
                            concepto.Exento = concepto.Total
                            concepto.Gravado = 0
                            With mCONCEPTOS
                                .Item("EX44").Total = .Item("EX44").Total + concepto.Total
                            End With


                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When the entry is not captured, the Total is the annual accumulated value of 54 minus half
    ''' of the Total of 71. For example, 10000 - 2000/2 = 9000. Exento and Gravado are left as they
    ''' were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador( _
            mTRABAJADOR As CLS_TRABAJADORc, _
            mPERIODO As CLS_PERIODO, _
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            mANUALES As CLS_COLLECTION_CONCEPTOS, _
            mSALDOS As CLS_SALDOS_COLLECTION, _
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
             )
        Dim concepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                concepto = .Item("43")
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0 Then
                        concepto.Total = concepto.Cap3
                    Else
                        concepto.Total = 0
                    End If
                Else
                    concepto.Total = (.Item("54").AcumuladoAnual - (.Item("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses exactly the same 54 and 71 formula as p_43_LiquidacionFondoAhorroTrabajador, but writes
    ''' to code 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa( _
            mTRABAJADOR As CLS_TRABAJADORc, _
            mPERIODO As CLS_PERIODO, _
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            mANUALES As CLS_COLLECTION_CONCEPTOS, _
            mSALDOS As CLS_SALDOS_COLLECTION, _
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
             )
        Dim concepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                concepto = .Item("43A")
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0 Then
                        concepto.Total = concepto.Cap3
                    Else
                        concepto.Total = 0
                    End If
                Else
                    concepto.Total = (.Item("54").AcumuladoAnual - (.Item("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes the first nonzero cap; if all caps are 0, the Total is left
    ''' unchanged, unlike the other methods, which set it to 0. Otherwise the Total combines 44, 44A
    ''' and 28; for example, 5000 + 5000 + 300 = 10300.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_( _
            mTRABAJADOR As CLS_TRABAJADORc, _
            mPERIODO As CLS_PERIODO, _
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
             )
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Those three Totals are zeroed, so this method must run after the ones that fill
                ' them, and a second uncaptured call yields 0. EX44 is not reset.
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
    ''' Computes the amount for 45 from the days in this run, then caps it with TOPE_SUPERIOR. Its
    ''' exempt share is capped by what remains of the monthly EX49 allowance, and the taxed rest
    ''' goes into PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasTrabajados As Double = .Item("DVIG").Total + _
                                                        .Item("DVAC").Total + _
                                                        .Item("SEPD").Total + _
                                                        .Item("DPEND").Total
                        ' Worked days are DVIG+DVAC+SEPD+DPEND minus (DAUS - DIASO), the same
                        ' shape as the count in p_42.
                        DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total - _
                                                            .Item("DIASO").Total)
                        ' A hire date inside the period replaces the count with inclusive calendar
                        ' days; for example, hired on the 10th with the period ending on the 15th
                        ' gives 5 + 1 = 6.
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And _
                            mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            DiasTrabajados = DateDiff(DateInterval.Day, _
                                                    mTRABAJADOR.FechaIngreso, _
                                                    mPERIODO.FechaFinal) + 1
                        End If

                        Dim DiasTrabajadosACU As Double = mANUALES.Item("DVIG").AcumuladoMensual + _
                                                        mANUALES.Item("DVAC").AcumuladoMensual + _
                                                        mANUALES.Item("SEPD").AcumuladoMensual + _
                                                        mANUALES.Item("DPEND").AcumuladoMensual
                        DiasTrabajadosACU = DiasTrabajadosACU - (mANUALES.Item("DAUS").AcumuladoMensual - _
                                                            mANUALES.Item("DIASO").AcumuladoMensual)

                        Dim DiasLaborTotal As Double = DiasTrabajados + DiasTrabajadosACU

                        Dim DIASPERIODO As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), _
                                                            Month(mPERIODO.FechaInicial))
                        Dim SALARIO_MINIMO As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim TOPE_INFERIOR As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The upper cap is the chosen daily base times the period days plus DPEND.
                        Dim TOPE_SUPERIOR As Double = SALARIO_MINIMO * _
                                                        (mPERIODO.Dias + _
                                                        .Item("DPEND").Total)
                        ' The exempt ceiling is 30 days of its base, minus what EX49 has already
                        ' accumulated this month, with a floor of 0.
                        TOPE_INFERIOR = TOPE_INFERIOR * 30
                        TOPE_INFERIOR = TOPE_INFERIOR - mANUALES.Item("EX49").AcumuladoMensual
                        TOPE_INFERIOR = IIf(TOPE_INFERIOR <= 0, 0, TOPE_INFERIOR)

                        Dim VALE_DESPENSA As Double = 0
                        Dim VALE_DESPENSA_GRAVADO As Double

                        ' A captured Cap1 is taken without the upper cap; only the exempt ceiling
                        ' applies to it.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                VALE_DESPENSA = .Item("45").Cap1
                            Else : VALE_DESPENSA = 0
                            End If
                            If VALE_DESPENSA > TOPE_INFERIOR Then
                                VALE_DESPENSA_GRAVADO = TOPE_INFERIOR
                            Else : VALE_DESPENSA_GRAVADO = VALE_DESPENSA
                            End If
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                ' Example: ValesDespensaSc 600 over a 15-day period for 13 worked
                                ' days gives 600/15*13 = 520.
                                VALE_DESPENSA = gPARAMS02.ValesDespensaSc / _
                                                mPERIODO.Dias * _
                                                DiasTrabajados

                            Else
                                Dim FactorCP As Double = gPARAMS02.ValesDespensaCp
                                VALE_DESPENSA = mTRABAJADOR.SueldoDiario * _
                                                DiasTrabajados * _
                                                FactorCP
                            End If
                            If VALE_DESPENSA > TOPE_SUPERIOR Then VALE_DESPENSA = TOPE_SUPERIOR

                            ' VALE_DESPENSA_GRAVADO holds the smaller of the amount and the exempt
                            ' ceiling, and is stored below as Exento, 49 and EX49.
                            If VALE_DESPENSA > TOPE_INFERIOR Then
                                VALE_DESPENSA_GRAVADO = TOPE_INFERIOR
                            Else : VALE_DESPENSA_GRAVADO = VALE_DESPENSA
                            End If
                        End If

                        ' A zero or negative amount writes nothing, so 45, 49 and EX49 keep their
                        ' prior values. For example, 520 against a ceiling of 400 gives Exento 400
                        ' and adds 120 to PSGR.
                        If VALE_DESPENSA > 0 Then
                            .Item("45").Total = VALE_DESPENSA
                            .Item("45").Exento = VALE_DESPENSA_GRAVADO
                            .Item("49").Total = VALE_DESPENSA_GRAVADO
                            .Item("EX49").Total = VALE_DESPENSA_GRAVADO
                            .Item("PSGR").Total = .Item("PSGR").Total + (.Item("45").Total - .Item("45").Exento)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's key, so the failing record can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
