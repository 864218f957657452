' Payroll formulas for individual pay concepts. Each function takes a worker, a period and the
' concept collection, and writes Total, Exento and Gravado back into that shared collection. Most
' functions also receive the annual and balance collections. An amount comes either from captured
' values (Capturado with Cap1 to Cap3) or from day-count concepts such as DVIG, DAUS and DIASO
' combined with the global parameters in gPARAMS02. Some results are added into accumulators
' (PGR1, EXEN) or copied into other concepts (53E, 40B, 49), so the day counts must already be
' filled in, and each function should run once per calculation. Errors are caught and shown in a
' message box instead of being raised to the caller.
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.CONTABILIDAD
Imports LORVAVEX.ESPIRIT.CALCULO.CIERRES_CONTABLES
Partial Public Class CLS_CRYSTAL_BELVOTRA : Implements I_FORMULARIO

#Region "p_41A_PREMIO_ASISTENCIA_A_"
    ''' <summary>
    ''' Sets concept 41A from its captured values. For company 012 at month end it then adds a fixed
    ''' bonus chosen by the position key. The result is mirrored into 53E and added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            ' When captured, a non-zero Cap2 takes precedence; otherwise Cap1 is used even if it
            ' is zero. When not captured, Total keeps whatever value it already held, and the
            ' bonuses below are added to that value.
            If mCON.Item("41A").Capturado = True Then
                If mCON.Item("41A").Cap2 <> 0 Then
                    mCON.Item("41A").Total = mCON.Item("41A").Cap2
                Else
                    mCON.Item("41A").Total = mCON.Item("41A").Cap1
                End If
            End If

            '******************** AGREGADO
            If mTRABA.ClaveCompania.Trim = "012" And mPER.IsMesFin Then
                ' Mid takes characters 5 to 7 of the trimmed position key. For example, "ABCD605X"
                ' yields "605" and adds 100. A key shorter than five characters yields an empty
                ' string and matches no group. Only one group can match, because the three code
                ' lists do not overlap.
                If Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "623" Then
                    mCON.Item("41A").Total += 100
                End If
                If Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "628" Then
                    mCON.Item("41A").Total += 150
                End If
                If Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "616" _
                         Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABA.ClavePuesto.Trim, 5, 3) = "608" Then
                    mCON.Item("41A").Total += 80
                End If
            End If
            '****************************************



            mCON.Item("53E").Total = mCON.Item("41A").Total 'FONACOT
            ' PGR1 is incremented rather than assigned, so running this function twice in one
            ' calculation adds 41A to PGR1 twice.
            mCON.Item("PGR1").Total += mCON.Item("41A").Total
            ' The whole premium is taxable: Exento is forced to zero, so Gravado always equals
            ' Total.
            mCON.Item("41A").Exento = 0
            mCON.Item("41A").Gravado = mCON.Item("41A").Total - mCON.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_41B_ASISTENCIA_PERFECTA_"
    ''' <summary>
    ''' When captured, Total is Cap1. Otherwise only company 005 with branch 005 gets an automatic
    ''' value: the captured Cap1 of concept 40B, not 40B's Total. Any other uncaptured worker keeps
    ''' the existing 41B Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            If mCON.Item("41B").Capturado = True Then
                mCON.Item("41B").Total = mCON.Item("41B").Cap1
            Else
                ' Both the company and the branch keys are trimmed before comparison, so padded
                ' keys such as "005 " still match.
                If mTRABA.ClaveCompania.Trim() = "005" And mTRABA.ClaveSucursal.Trim() = "005" Then
                    mCON.Item("41B").Total = mCON.Item("40B").Cap1  'premio de puntualidad
                End If
            End If
            '************************
            mCON.Item("PGR1").Total += mCON.Item("41B").Total
            mCON.Item("41B").Exento = 0
            mCON.Item("41B").Gravado = mCON.Item("41B").Total - mCON.Item("41B").Exento
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_41C_PREMIO_ASISTENCIA_CC_"
    ''' <summary>
    ''' Pays 41C as days times daily salary when captured, or as one automatic day for a specific
    ''' group of workers. The amount is mirrored into 40B, fully taxable, and added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            '******************** AGREGADO
            If mCON.Item("41C").Capturado = True Then
                ' Cap1 is treated as a number of days. For example, Cap1 = 2 with SueldoDiario =
                ' 300 gives 600.
                mCON.Item("41C").Total = mCON.Item("41C").Cap1 * mTRABA.SueldoDiario
                mCON.Item("40B").Total = mCON.Item("41C").Total
                mCON.Item("40B").Exento = 0
                mCON.Item("40B").Gravado = mCON.Item("40B").Total - mCON.Item("40B").Exento
            Else
                ' Automatic case: company 002, category factor "S", worker type SNA or SPA, and
                ' department 304 or 1022. All four conditions must hold.
                If mTRABA.ClaveCompania.Trim = "002" And mTRABA.CategoriaFactor = "S" _
                And (mTRABA.TipoTrabajador.Trim = "SNA" Or mTRABA.TipoTrabajador.Trim = "SPA") _
                And (mTRABA.ClaveDepartamento.Trim = "304" Or mTRABA.ClaveDepartamento.Trim = "1022") Then
                    mCON.Item("41C").Total = mTRABA.SueldoDiario
                    ' Absences net of DIASO. For example, DAUS = 1 and DIASO = 1 gives 0, so the
                    ' day's salary is kept as long as DIASR is also 0. Any non-zero difference or
                    ' any DIASR cancels the premium.
                    Dim mTOTAL_DIAS As Double = mCON.Item("DAUS").Total - mCON.Item("DIASO").Total
                    If mTOTAL_DIAS <> 0 Or mCON.Item("DIASR").Total <> 0 Then
                        mCON.Item("41C").Total = 0
                    End If
                    ' 40B is overwritten even when the premium was cancelled, so a qualifying
                    ' worker with absences ends up with 40B = 0.
                    mCON.Item("40B").Total = mCON.Item("41C").Total
                    mCON.Item("40B").Exento = 0
                    mCON.Item("40B").Gravado = mCON.Item("40B").Total - mCON.Item("40B").Exento
                End If
            End If
            '****************************************

            mCON.Item("PGR1").Total += mCON.Item("41C").Total
            ' Exento is reset to zero after PGR1 is updated, so the full 41C amount is taxable.
            mCON.Item("41C").Exento = 0
            mCON.Item("41C").Gravado = mCON.Item("41C").Total - mCON.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_41D_PREMIO_PRODUCTIVIDAD_"
    ''' <summary>
    ''' Captured Cap1 becomes Total; otherwise the existing Total is kept. Either way the amount is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON.Item("41D").Capturado = True Then mCON.Item("41D").Total = mCON.Item("41D").Cap1
            mCON.Item("PGR1").Total += mCON.Item("41D").Total
            mCON.Item("41D").Exento = 0
            mCON.Item("41D").Gravado = mCON.Item("41D").Total - mCON.Item("41D").Exento
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_41E_PRODUCTIVIDAD_VENTAS_"
    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 or the existing Total is added to PGR1, with Exento zero
    ''' and Gravado equal to Total.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON.Item("41E").Capturado = True Then mCON.Item("41E").Total = mCON.Item("41E").Cap1
            mCON.Item("PGR1").Total += mCON.Item("41E").Total
            mCON.Item("41E").Exento = 0
            mCON.Item("41E").Gravado = mCON.Item("41E").Total - mCON.Item("41E").Exento
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_42_FondoAhorro"
    ''' <summary>
    ''' Computes the savings fund amount for concept 42. The amount is either captured or derived
    ''' from days worked times daily salary times a factor, and an automatic amount is capped by a
    ''' limit based on the minimum wage. The result is fully exempt and is added to EXEN. Mode "F"
    ''' clears the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' These are declared outside the Try block, so they exist even if an error occurs early.
        ' mAGUINALDO holds a day count, not money.
        Dim mVACACIONES As Double = 0
        Dim mAGUINALDO As Double = 0
        Dim mDIFERENCIA As Double = 0
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoZona

            Dim mDiffSalarios As Double
            mVACACIONES = mCON.Item("DVAC").Total

            ' In mode "F" vacation days are excluded from both the cap and the fund day count.
            If MOD_CALCULO = "F" Then mVACACIONES = 0

            ' Cap per day = minimum wage × 30 × 10 × 0.13 / 30, which is the minimum wage × 1.3.
            ' For example, a minimum wage of 100 gives 3900 / 30 = 130 per day; with 15 days in
            ' DNOM plus the other day concepts the cap is 1950.
            mDiffSalarios = mSALARIO_MINIMO * 30 * 10 * 0.13
            mDiffSalarios = (mDiffSalarios / 30) * (mCON.Item("DNOM").Total + mVACACIONES + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DIASO").Total)
            Dim mDIAS_DEL_PERIODO As Integer = mPER.Dias
            Dim mDIAS_FONDO As Double

            Dim mMONTO_FONDO_AHORRO As Double
            Dim mFACTOR_FONDO_AHORRO As Double
            ' In the captured branch a non-zero Cap1 is taken as the amount itself. The salary cap
            ' computed above is not applied to captured amounts.
            If mCONCEPTOS.Item("42").Capturado = True Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mMONTO_FONDO_AHORRO = mCONCEPTOS.Item("42").Total
                Else
                    mMONTO_FONDO_AHORRO = 0
                    mCONCEPTOS.Item("42").Total = mMONTO_FONDO_AHORRO
                End If

                ' In mode "F", unless IsFiniquito is non-zero, all captures and the Total are
                ' cleared and Capturado is set to False, so a later run treats the concept as not
                ' captured.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    mMONTO_FONDO_AHORRO = 0
                    mCONCEPTOS.Item("42").Cap1 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Cap2 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Cap3 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Total = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' These Exento and Gravado values are recomputed after the branch anyway, from the
                ' same mMONTO_FONDO_AHORRO.
                mCON.Item("42").Exento = mMONTO_FONDO_AHORRO
                mCON.Item("42").Gravado = mCON.Item("42").Total - mCON.Item("42").Exento
            Else
                ' The key is wrapped in commas, so a parameter list such as ",304,1022," matches
                ' "304" but not "30". An excluded department or position exits immediately,
                ' leaving concept 42 untouched and EXEN not incremented.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABA.ClaveDepartamento.Trim() & ",") <> 0 Then Exit Function
                ''DPTOS SIN FONDO DE AHORRO
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABA.ClavePuesto.Trim() & ",") <> 0 Then Exit Function
                ''PUESTOS SIN PAGO DE FONDO
                mDIAS_FONDO = mCON.Item("DVIG").Total + mVACACIONES + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
                ' Combines vacation days, DIASC, DPEND and SEPD into one extra-day figure, which
                ' is added to DVIG below.
                mAGUINALDO = mVACACIONES + mCON.Item("DIASC").Total + mCON.Item("DPEND").Total + mCON.Item("SEPD").Total
                ' Absences net of DIASO, subtracted from the fund days.
                mDIFERENCIA = mCON.Item("DAUS").Total - mCON.Item("DIASO").Total
                ' This replaces the day count computed on the line above. For example, DVIG = 15,
                ' all extras 0, DAUS = 2 and DIASO = 0 give 13 days.
                mDIAS_FONDO = (mCON.Item("DVIG").Total + mAGUINALDO) - mDIFERENCIA
                ' A negative day count (more absences than days) is clamped to zero, so the amount
                ' can never go negative.
                If mDIAS_FONDO <= 0 Then mDIAS_FONDO = 0
                ' Only the first character of the trimmed worker type decides the factor: "S" uses
                ' FondoAhorroSp, anything else uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    mFACTOR_FONDO_AHORRO = gPARAMS02.FondoAhorroSp
                Else
                    mFACTOR_FONDO_AHORRO = gPARAMS02.FondoAhorroCp
                End If

                ' For example, SueldoDiario 300 × 13 days × a factor of 0.13 gives 507.
                mMONTO_FONDO_AHORRO = (mTRABA.SueldoDiario * mDIAS_FONDO) * mFACTOR_FONDO_AHORRO

                ' Cap1 stores the computed day count, not money, so later reads of Cap1 on concept
                ' 42 see days.
                mCON.Item("42").Cap1 = mDIAS_FONDO
                mCON.Item("42").Total = mMONTO_FONDO_AHORRO

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    mMONTO_FONDO_AHORRO = 0
                    mCONCEPTOS.Item("42").Cap1 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Cap2 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Cap3 = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Total = mMONTO_FONDO_AHORRO
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The cap is applied only in the automatic branch, after the mode "F" clearing. In
                ' the example, 507 is below 1950 and stays unchanged.
                If mMONTO_FONDO_AHORRO > mDiffSalarios Then mMONTO_FONDO_AHORRO = mDiffSalarios
            End If

            ' Both branches reach this point, so Total is rewritten with the possibly capped
            ' amount.
            mCON.Item("42").Total = mMONTO_FONDO_AHORRO
            mCON.Item("EX42").Total = mMONTO_FONDO_AHORRO
            ' EXEN is incremented, not assigned, so each run adds the fund amount again.
            mCON.Item("EXEN").Total += mCON.Item("EX42").Total
            ' The full fund amount is exempt, so Gravado is always zero here.
            mCON.Item("42").Exento = mMONTO_FONDO_AHORRO
            mCON.Item("42").Gravado = mCON.Item("42").Total - mCON.Item("42").Exento

            'Si es aguinaldo no grava ISR
            If mPER.TipoNomina = eTipoPeriodoNomina.AGUINALDO Then
                ' On an aguinaldo payroll, concepts 42 and EX42 are zeroed. The EXEN increment
                ' made a few lines above is not reversed.
                mCON.Item("42").Total = 0
                mCON.Item("EX42").Total = 0
                mCON.Item("42").Exento = 0
                mCON.Item("42").Gravado = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_42A_InteresesFondoAhorro"
    ''' <summary>
    ''' When captured, Total is the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are zero.
    ''' Otherwise Total is left as is. This concept is neither added to PGR1 nor taxed.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ' Exento and Gravado are both zero whether or not the concept was captured.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_43_ValesGasolina_"
    ''' <summary>
    ''' Takes only worker, period and concepts. Captured Cap1 becomes Total, the amount is added to
    ''' PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON.Item("43").Capturado = True Then mCON.Item("43").Total = mCON.Item("43").Cap1
            mCON.Item("PGR1").Total += mCON.Item("43").Total
            mCON.Item("43").Exento = 0
            mCON.Item("43").Gravado = mCON.Item("43").Total - mCON.Item("43").Exento
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_44_DevolucionFondoAhorroTrabajador"
    ''' <summary>
    ''' When captured, Total is the first non-zero capture or 0. Otherwise Total comes from the
    ''' balance of concept 54 in the balance collection. Exento and Gravado are both zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMAN As CLS_COLLECTION_CONCEPTOS = mANUALES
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
                    ' When no 54 balance entry is returned, the existing Total is left unchanged.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_44A_DevolucionFondoAhorroEmpresa"
    ''' <summary>
    ''' Same selection as concept 44, but the fallback reads the balance of 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMAN As CLS_COLLECTION_CONCEPTOS = mANUALES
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
                    ' When no 54A balance entry is returned, Total is left unchanged.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_43_LiquidacionFondoAhorroTrabajador"
    ''' <summary>
    ''' Writes concept 43, the same entry that p_43_ValesGasolina_ writes, so whichever runs last
    ''' decides its Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Annual accumulation of 54 minus half of concept 71's Total. For example,
                    ' 6000 − 1000 / 2 = 5500.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_43A_LiquidacionFondoAhorroEmpresa"
    ''' <summary>
    ''' Settlement counterpart for concept 43A. Captures take priority in the order Cap1, Cap2,
    ''' Cap3, and Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' This is the same formula as the worker settlement, based on concept 54A.
                    ' For example, 5000 - 800/2 = 4600.
                    .Total = (mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_44Z_LIQFAEMPTRAB_"
    ''' <summary>
    ''' Combines the fund refunds 44 and 44A with concept 28 into 44Z, then zeroes the three source
    ''' concepts. It must therefore run after the functions that fill 44 and 44A.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Unlike the other captured concepts, if Cap1, Cap2 and Cap3 are all zero, Total keeps
            ' its previous value instead of becoming 0.
            If mCON.Item("44Z").Capturado = True Then
                If mCON.Item("44Z").Cap1 <> 0 Then
                    mCON.Item("44Z").Total = mCON.Item("44Z").Cap1
                ElseIf mCON.Item("44Z").Cap2 <> 0 Then
                    mCON.Item("44Z").Total = mCON.Item("44Z").Cap2
                ElseIf mCON.Item("44Z").Cap3 <> 0 Then
                    mCON.Item("44Z").Total = mCON.Item("44Z").Cap3
                End If
            Else
                ' For example, 44 = 3000, 44A = 3000 and 28 = 200 give 44Z = 6200.
                mCON.Item("44Z").Total = (mCON.Item("44").Total + mCON.Item("44A").Total + mCON.Item("28").Total)
            End If
            ' The sources are cleared in both branches, so after this call only 44Z carries the
            ' combined amount.
            mCON.Item("44").Total = 0
            mCON.Item("44A").Total = 0
            mCON.Item("28").Total = 0
            mCON.Item("44Z").Exento = 0
            mCON.Item("44Z").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_45_ValesDespensa()"
    ''' <summary>
    ''' Computes food vouchers for concept 45 from daily salary, payable days and a percentage,
    ''' capped by a daily value times (15 + DPEND). The capped amount is mirrored into 49 as exempt.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mMAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mDIAS_TOTAL As Double
            Dim mDIAS_TOTAL_ACUMULADO As Double

            ' Payable days are DVIG, DVAC, SEPD and DPEND, minus absences net of DIASO.
            mDIAS_TOTAL = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
            mDIAS_TOTAL = mDIAS_TOTAL - (mCON.Item("DAUS").Total - mCON.Item("DIASO").Total)
            ' A hire date inside the period replaces the day count with calendar days from hire to
            ' period end, inclusive, so absences are ignored. For example, a hire on the 10th with
            ' the period ending on the 15th gives 6 days.
            If mTRABA.FechaIngreso >= mPER.FechaInicial And mTRABA.FechaIngreso <= mPER.FechaFinal Then
                mDIAS_TOTAL = DateDiff(DateInterval.Day, mTRABA.FechaIngreso, mPER.FechaFinal) + 1

            End If

            ' Month-to-date accumulation of the same day concepts, read from the annual
            ' collection, with net absences subtracted on the next line.
            mDIAS_TOTAL_ACUMULADO = mMAN.Item("DVIG").AcumuladoMensual + mMAN.Item("DVAC").AcumuladoMensual +
                    mMAN.Item("SEPD").AcumuladoMensual + mMAN.Item("DPEND").AcumuladoMensual

            mDIAS_TOTAL_ACUMULADO = mDIAS_TOTAL_ACUMULADO - (mMAN.Item("DAUS").AcumuladoMensual - mMAN.Item("DIASO").AcumuladoMensual)


            Dim mDIAS_ACUMULADOS_Y_PGO As Double = mDIAS_TOTAL + mDIAS_TOTAL_ACUMULADO
            Dim mDIAS_PERIODICIDAD As Integer = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))


            Dim mMonto_ValesDespensa As Double
            Dim mMONTO_TOPE As Double
            Dim mMONTO_EXENTO As Double
            ' The daily value is UMA when Aplica_Uma is exactly "SI", and otherwise the minimum
            ' wage parameter SalarioMinimoDf.
            Dim UMA_Diario As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' For example, a daily value of 100 with DPEND = 0 gives a cap of 100 × 15 = 1500.
            mMONTO_TOPE = (UMA_Diario * (15 + mCON.Item("DPEND").Total))
            Dim Monto_Sueldo As Double = 0
            Dim Porcentaje_Vales_Despensa As Double
            ' When captured, a non-zero Cap1 is the amount itself; a zero Cap1 gives 0.
            If mCONCEPTOS.Item("45").Capturado = True Then
                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                    Monto_Sueldo = mCONCEPTOS.Item("45").Cap1
                Else
                    Monto_Sueldo = 0
                End If
            Else

                ' Only category factor "S" gets an automatic amount; any other uncaptured worker
                ' gets 0.
                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                    Porcentaje_Vales_Despensa = gPARAMS02.ValesDespensaSp
                    ' For example, 300 × 15 days × 0.10 gives 450.
                    Monto_Sueldo = mTRABAJADOR.SueldoDiario * mDIAS_TOTAL * Porcentaje_Vales_Despensa
                End If

            End If

            ' Captured and automatic amounts are both limited to the cap.
            If Monto_Sueldo > mMONTO_TOPE Then Monto_Sueldo = mMONTO_TOPE

            mCON.Item("45").Total = Monto_Sueldo
            ' After the clamp above, Total never exceeds the cap, so this always yields Total and
            ' 49 equals 45.
            mMonto_ValesDespensa = IIf(mCON.Item("45").Total <= mMONTO_TOPE, mCON.Item("45").Total, mMONTO_TOPE)
            mCON.Item("49").Total = mMonto_ValesDespensa
            mCON.Item("49").Exento = mMonto_ValesDespensa
            ' Because 49's exempt amount equals 45's Total, Gravado on 45 comes out as zero.
            mCON.Item("45").Gravado = mCON.Item("45").Total - mCON.Item("49").Exento

        Catch ex As Exception
            ' The worker key is included in the message so the failing employee can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
