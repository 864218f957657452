' Computes a set of payroll concepts for one worker in one period by reading and writing entries
' of the shared mCONCEPTOS collection by key. Most methods follow one pattern: a manually captured
' concept takes its Total from Cap1 (or the first nonzero of Cap1, Cap2, Cap3); otherwise the
' Total is derived from other concepts, worker fields or global parameters, and Exento and Gravado
' are then set so that Gravado equals Total minus Exento. Several methods add their Total into
' running accumulators such as "PGR1", "EXEN" or "EX44", so calling a method twice for the same
' worker adds twice. Call order matters: p_44Z reads "44", "44A" and "28" and then zeroes them,
' and p_42 reads day-count concepts that must already hold their values. Each method catches its
' own exceptions and shows a message box, and any updates made before the error stay in place.
Imports Procesos

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, a nonzero Cap2 takes precedence over Cap1. When not captured, Total keeps
    ''' whatever value it already had before the company bonus is added.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' Only company "012" at month end gets a bonus, chosen by characters 5 to 7 of the
                ' trimmed job key. For example, ClavePuesto "ABCD610X" gives "610", which adds
                ' 150. The three code groups do not overlap, so at most one bonus applies.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" _
                    Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then _
                        .Item("41A").Total += 100
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then _
                        .Item("41A").Total += 150
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" _
                    Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" _
                    Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then _
                        .Item("41A").Total += 80
                End If
                ' "53E" gets a copy of the final 41A amount, and "PGR1" accumulates it, so these
                ' lines must run after the bonus is added.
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
    ''' Unlike the other 41x methods, this one does not add into "PGR1". When not captured, only
    ''' company "005" with branch "005" receives a value, taken from Cap1 of concept "40B". Every
    ''' other worker keeps the Total already held.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then _
                        .Item("41B").Total = .Item("40B").Cap1
                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is multiplied by the daily wage, and the result is also copied into
    ''' "40B" with that concept fully taxable. "40B" is overwritten only in the captured branch and
    ''' the eligible branch; otherwise it is left untouched.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The eligible worker gets one daily wage, but loses it entirely if absence
                    ' days "DAUS" differ from "DIASO" or "DIASR" is nonzero. For example,
                    ' SueldoDiario 300 with DAUS 2, DIASO 2 and DIASR 0 keeps 300, while DAUS 3
                    ' gives 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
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
    ''' Adds into "PGR1" even when the concept is not captured, using whatever Total was already
    ''' there.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then _
                    .Item("41D").Total = .Item("41D").Cap1
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_41D: a captured Cap1 replaces Total, and the Total is accumulated into
    ''' "PGR1" and treated as fully taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then _
                    .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" removes vacation days from every day count. Unless concept 42 is flagged
    ''' IsFiniquito, it also clears the concept's captures and Capturado flag. The calculated amount
    ''' is treated as entirely exempt and added into "EXEN".
    ''' </summary>
    Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                              mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                              mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                              mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                              mSALDOS As CLS_SALDOS_COLLECTION, _
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal MOD_CALCULO As String)
        Dim mDIAS_DEVENGADOS As Double = 0
        Dim mDIAS_PAGADOS As Double = 0
        Dim TotDiasEfect As Double = 0
        Dim mDifAusI As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mVDT As Double
                        Dim mRESULTADO As Double
                        Dim mSMDF As Double
                        Dim mLIMITEFAHO As Double
                        mSMDF = gPARAMS02.SalarioMinimoZona
                        mVDT = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            mVDT = 0
                        End If
                        ' The limit is a monthly figure turned into a daily one and scaled by the
                        ' sum of several day concepts. For example, SalarioMinimoZona 100 gives
                        ' 100*30*10*0.13 = 3900, which is 130 per day; with 15 days in the sum the
                        ' limit is 1950.
                        mLIMITEFAHO = mSMDF * 30 * 10 * 0.13
                        mLIMITEFAHO = (mLIMITEFAHO / 30) * (.Item("DNOM").Total + mVDT + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                        mDIAS_PAGADOS = mPERIODO.Dias
                        ' A captured amount is used as it stands. The limit is applied only in the
                        ' calculated branch below, not here.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mRESULTADO = mCONCEPTOS.Item("42").Total
                            Else
                                mRESULTADO = 0
                                mCONCEPTOS.Item("42").Total = mRESULTADO
                            End If

                            ' This reset also clears Capturado, so a later run in the same state
                            ' takes the calculated branch.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mRESULTADO = 0
                                mCONCEPTOS.Item("42").Cap1 = mRESULTADO
                                mCONCEPTOS.Item("42").Cap2 = mRESULTADO
                                mCONCEPTOS.Item("42").Cap3 = mRESULTADO
                                mCONCEPTOS.Item("42").Total = mRESULTADO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            .Item("42").Exento = mRESULTADO
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            ' Both parameter lists are matched as comma-wrapped tokens, so a list
                            ' such as ",304,1022," matches department "304" through ",304,". A
                            ' nonzero InStr position counts as True. Exit Function leaves concept
                            ' 42 untouched and adds nothing to "EXEN".
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                Exit Function
                            End If
                            mDIAS_DEVENGADOS = (.Item("DVIG").Total + mVDT + .Item("SEPD").Total + .Item("DPEND").Total)
                            ' Earned days are DVIG plus the effective extra days, minus absences
                            ' not covered by "DIASO". For example, DVIG 15 with DAUS 2 and every
                            ' other count 0 gives 15 + 0 - 2 = 13. A negative result is clamped to
                            ' 0.
                            TotDiasEfect = mVDT + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDifAusI = .Item("DAUS").Total - .Item("DIASO").Total
                            mDIAS_DEVENGADOS = (.Item("DVIG").Total + TotDiasEfect) - mDifAusI
                            If mDIAS_DEVENGADOS <= 0 Then mDIAS_DEVENGADOS = 0
                            Dim mTASA_FONDO_AHORRO As Double
                            ' A worker type starting with "S" uses the FondoAhorroSp rate; any
                            ' other type, including an empty one, uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mTASA_FONDO_AHORRO = gPARAMS02.FondoAhorroSp
                            Else
                                mTASA_FONDO_AHORRO = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, SueldoDiario 300, 13 earned days and a rate of 0.1 give
                            ' 390. Cap1 records the days, and Total briefly holds the amount
                            ' before the limit is applied.
                            mRESULTADO = mTRABAJADOR.SueldoDiario * mDIAS_DEVENGADOS * mTASA_FONDO_AHORRO
                            .Item("42").Cap1 = mDIAS_DEVENGADOS
                            .Item("42").Total = mRESULTADO
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mRESULTADO                      = 0
                                mCONCEPTOS.Item("42").Cap1      = mRESULTADO
                                mCONCEPTOS.Item("42").Cap2      = mRESULTADO
                                mCONCEPTOS.Item("42").Cap3      = mRESULTADO
                                mCONCEPTOS.Item("42").Total     = mRESULTADO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            If mRESULTADO > mLIMITEFAHO Then mRESULTADO = mLIMITEFAHO
                        End If
                        ' The whole amount is exempt. It is mirrored in "EX42" and added to the
                        ' "EXEN" accumulator, which the aguinaldo branch below depends on when it
                        ' reverses the addition.
                        .Item("42").Total = mRESULTADO
                        .Item("EX42").Total = mRESULTADO
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = mRESULTADO
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        If mPERIODO.TipoNomina = 6 Then ' Si es aguinaldo no pagado fondo de ahorro 
                            .Item("42").Total = 0
                            ' "EXEN" must be reduced before "EX42" is zeroed, or the subtraction
                            ' would remove nothing.
                            .Item("EXEN").Total -= .Item("EX42").Total
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        'CONDICION EJECUTIVOS ESPECIALES
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim drESpecial As DataRow()
                            ' Apostrophes in the worker key are doubled so the DataTable filter
                            ' expression stays valid. Only the first matching row is read, and a
                            ' null COMP_EJECUTIVA counts as False.
                            drESpecial = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim mEspecial As Boolean = False
                            If drESpecial.Length > 0 Then
                                mEspecial = IIf(IsDBNull(drESpecial(0)("COMP_EJECUTIVA")) = False, drESpecial(0)("COMP_EJECUTIVA"), False)
                            End If
                            If mEspecial Then
                                ' For these workers, concept "13" is reduced by the final 42
                                ' amount, but only when "13" is positive, and "13" then becomes
                                ' fully taxable.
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
    ''' A captured concept uses the first nonzero of Cap1, Cap2, Cap3, or 0 if all are zero. Exento
    ''' and Gravado are always zeroed, whatever the Total is.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                .Exento     = 0
                .Gravado    = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes only three parameters. Concept "43" is also written by
    ''' p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two runs later sets its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then _
                    .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                                  mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                  mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                  mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        If .Capturado Then
                            ' Single-line If/Else If chain: Cap1 5, Cap2 0 and Cap3 7 give 5,
                            ' while 0, 0, 7 gives 7. The captured branch leaves Exento and Gravado
                            ' as they were and adds nothing to "EX44".
                            If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                        Else
                            ' The amount comes from GetFAEspecial with flag "T". It is recorded as
                            ' fully exempt and added into "EX44", which p_44A also accumulates
                            ' into.
                            Dim mMontoEspecial As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "T")
                            .Total = mMontoEspecial
                            .Exento = mMontoEspecial
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += mMontoEspecial
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                        Else
                            ' Same as p_44 but with flag "E" and concept "44A". Both methods add
                            ' into "EX44", so its value is the sum of the two amounts.
                            Dim mMontoEspecial As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "E")
                            .Total = mMontoEspecial
                            .Exento = mMontoEspecial
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += mMontoEspecial
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' Without a capture, Total is the annual accumulation of "54" minus half of
                    ' the current Total of "71". For example, 5000 - 1200/2 = 4400. Exento and
                    ' Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' Uses the same formula as concept "43", so when neither is captured both
                    ' concepts receive the same amount.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' If every Cap is zero, this chain has no final Else, so Total keeps its
                    ' previous value rather than becoming 0.
                    If .Item("44Z").Cap1 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap1 Else If .Item("44Z").Cap2 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap2 Else If .Item("44Z").Cap3 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap3
                Else
                    ' Consolidates the three source concepts. For example, 44 = 1000, 44A = 800
                    ' and 28 = 200 give 2000.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Only the Totals of the sources are zeroed, so their amounts appear only under
                ' "44Z" from here on; their Exento values and "EX44" keep what p_44 and p_44A
                ' stored.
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

End Class 'CLS_CALDENOR 
