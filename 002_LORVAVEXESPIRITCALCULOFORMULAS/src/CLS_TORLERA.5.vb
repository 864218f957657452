' Computes a run of payroll concepts for one worker and one period by reading and writing entries
' of the shared concept collection, keyed by code strings. Each method has the same shape. When a
' concept is Capturado, its Total comes from a captured value (Cap1, or the first nonzero of Cap1,
' Cap2, Cap3). Otherwise it is derived from day counts, balances, accumulations in mANUALES or
' rates in gPARAMS02, and then Exento and Gravado are split. Several methods add into the running
' totals PGR1 or PSGR rather than setting them, so each must run only once per calculation, and
' the liquidation and 44Z methods read totals that other concepts must already hold. Each method
' catches its own exceptions and shows a message box, so values written before a failure stay in
' place.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.DATA
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports LORVAVEX.ESPRIT.VB

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Captured Cap1 is a number of days priced at the worker's daily salary. For example, Cap1 = 2
    ''' with SueldoDiario = 300 gives 600. That amount is mirrored into 40B as fully taxable. When
    ''' 41C is not captured, it keeps the Total it already held, and only the PGR1 addition and the
    ''' exempt/taxable split run.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' 40B is written only on the captured path; otherwise its previous values are
                    ' left alone.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' PGR1 accumulates instead of being assigned, so every call adds 41C's Total
                ' again; without capture, the Total carried in from earlier is what gets added.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                ' Forcing Exento to 0 makes the whole Total taxable, so Gravado equals Total.
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            Catch Err As Exception
                ' The exception is reported and swallowed; concepts changed before it keep their
                ' new values and the caller sees no failure.
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same flow as 41C, but Cap1 is taken as an amount rather than days, so there is no salary
    ''' multiplication. The full Total goes into PGR1 and is fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            Catch Err As Exception
                MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Identical to 41D for concept 41E: a captured Cap1 becomes Total, Total is added to PGR1, and
    ''' Gravado equals Total.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            Catch Err As Exception
                MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Produces concept 42 and its exempt mirror EX42, either from a captured amount or from a rate
    ''' applied to a net day count. The result is capped by a day-prorated limit, its exempt part is
    ''' bounded by the room left this month, and the taxable remainder is added to PSGR. MOD_CALCULO
    ''' = "F" drops the DVAC days and, unless 42 is flagged IsFiniquito, zeroes and un-captures the
    ''' concept.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODo As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        With mCONCEPTOS
            Try
                Dim mPER As CLS_PERIODO : mPER = mPERIODO
                Dim mTRAB As CLS_TRABAJADORc : mTRAB = mTRABAJADOR
                Dim mCONS As CLS_COLLECTION_CONCEPTOS : mCONS = mCONCEPTOS
                Dim mINDB As CLS_COLLECTION_CONCEPTOS : mINDB = mANUALES
                ' The two bases are chosen independently: AplicaUma is compared with the string
                ' "SI", and Exento_UMA is tested as a boolean. The general cap and the exempt cap
                ' can therefore rest on different daily values.
                Dim mSUELDO_TOPE As Double = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mTOPE_EXENTO_ As Double = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Divisor that turns the per-period rates FondoAhorroSc/Cc into a daily figure: 7
                ' when the period category starts with "S", 15 otherwise.
                Dim mFACTD_SE As Double = CDbl(IIf(Mid$(mPER.Categoria, 1, 1) = "S", 7, 15))
                Dim mSEPD_AGUINALDO As Double
                Dim DIAS_TOPE As Double
                Dim mEXCEDENTE As Double
                Dim mTOTAL_DIAS As Integer
                Dim mTOPE_GRAVABLE As Double
                Dim mIMSS_BASE As Double
                Dim mCONCEPTO_EX As Double
                Dim mCONCEPTO_GR As Double
                Dim mSDI_ As Double
                Dim mTOTAL_DIAS_ACT As Double = 0
                Dim mTOTAL_DIAS_AUS As Double = 0
                Dim mTOPE_ As Double
                mSEPD_AGUINALDO = mCONS.Item("DVAC").Total
                ' In mode F, the DVAC days are left out of the day sum used for DIAS_TOPE and of
                ' the active days below.
                If MOD_CALCULO = "F" Then mSEPD_AGUINALDO = 0
                ' The cap is 13% of 300 days of the base, prorated over 30 by the days DNOM, DVAC
                ' (unless mode F), SEPD, DPEND and DIASO. For example, base 100 gives
                ' 100*30*10*0.13 = 3900, and with 15 days the next line yields 3900/30*15 = 1950.
                DIAS_TOPE = mSUELDO_TOPE * 30 * 10 * 0.13
                '*****************************
                DIAS_TOPE = DIAS_TOPE / 30 * (mCONS.Item("DNOM").Total + mSEPD_AGUINALDO + mCONS.Item("SEPD").Total + mCONS.Item("DPEND").Total + mCONS.Item("DIASO").Total)

                '29022016
                mEXCEDENTE = mTOPE_EXENTO_ * 30 * 10 * 0.13
                '*****************************
                mEXCEDENTE = mEXCEDENTE - mINDB.Item("EX42").AcumuladoMensual

                ' At this point mEXCEDENTE is the same 3900-style monthly figure on the exempt
                ' base, less the EX42 already accumulated this month, and it is floored at 0. For
                ' example, 3900 with 3000 already exempt leaves 900 of room.
                mEXCEDENTE = IIf(mEXCEDENTE <= 0, 0, mEXCEDENTE)

                mTOTAL_DIAS = mPER.Dias

                If mCONCEPTOS.Item("42").Capturado _
                    Then
                    ' On the captured path, Cap1 is the amount as entered. It bypasses the
                    ' department/position exclusion and the DIAS_TOPE cap; only the exempt room
                    ' limits Exento.
                    .Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mTOPE_ = .Item("42").Total

                    '29022016
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        ' In mode F without IsFiniquito, the captured amount is discarded and
                        ' Capturado is cleared, so 42 ends at 0 with Exento 0.
                        mTOPE_ = 0
                        mCONCEPTOS.Item("42").Cap1 = mTOPE_
                        mCONCEPTOS.Item("42").Cap2 = mTOPE_
                        mCONCEPTOS.Item("42").Cap3 = mTOPE_
                        mCONCEPTOS.Item("42").Total = mTOPE_
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    '*****************************
                    If mTOPE_ > mEXCEDENTE Then
                        ' Exento is the smaller of the amount and the remaining monthly room.
                        mCONCEPTOS.Item("42").Exento = mEXCEDENTE
                    Else
                        mCONCEPTOS.Item("42").Exento = mTOPE_
                    End If
                Else
                    ' Each key is wrapped in commas before it is searched in the comma-delimited
                    ' lists, so department "12" matches only ",12," and not ",123,". When the
                    ' worker is in either list, the function exits with 42, EX42 and PSGR
                    ' untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") = 0 _
                     AndAlso InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRAB.ClavePuesto.Trim & ",") = 0 _
                    Then
                        mIMSS_BASE = mCONS.Item("DVIG").Total + mSEPD_AGUINALDO + mCONS.Item("SEPD").Total + mCONS.Item("DPEND").Total + mCONS.Item("DIASO").Total
                        ' Net days are DVIG, plus the active days (DVAC days, DIASC, DPEND, SEPD),
                        ' minus the absences not offset by DIASO. For example, DVIG 15, DAUS 2,
                        ' DIASO 0 and all the others 0 give 13.
                        mTOTAL_DIAS_ACT = mSEPD_AGUINALDO + mCONS.Item("DIASC").Total + mCONS.Item("DPEND").Total + mCONS.Item("SEPD").Total
                        mTOTAL_DIAS_AUS = mCONS.Item("DAUS").Total - mCONS.Item("DIASO").Total
                        mIMSS_BASE = mCONS.Item("DVIG").Total + mTOTAL_DIAS_ACT - mTOTAL_DIAS_AUS

                        ' The floor at 0 keeps heavy absences from producing a negative
                        ' contribution.
                        If mIMSS_BASE <= 0 Then
                            mIMSS_BASE = 0
                        End If
                        ' CategoriaFactor selects the parameter pair, and only one rate of the
                        ' pair may be nonzero. The p rate is a fraction of salary (SueldoDiario ×
                        ' days × rate): 200 × 13 × 0.13 = 338. The c rate is a per-period amount
                        ' turned daily: 150 / 7 × 13 ≈ 278.57. If both rates or neither are
                        ' nonzero, mTOPE_ stays 0.
                        If mTRAB.CategoriaFactor = "S" _
                            Then
                            If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 _
                            Then
                                mCONCEPTO_GR = gPARAMS02.FondoAhorroSp
                                mTOPE_ = mTRAB.SueldoDiario * mIMSS_BASE * mCONCEPTO_GR
                            End If

                            If gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 _
                                Then

                                mCONCEPTO_GR = gPARAMS02.FondoAhorroSc / mFACTD_SE

                                mTOPE_ = mCONCEPTO_GR * mIMSS_BASE

                            End If
                        End If

                        ' Category C follows the same rule with the Cp/Cc pair. A category other
                        ' than S or C leaves mTOPE_ at 0.
                        If mTRAB.CategoriaFactor = "C" Then
                            If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 _
                             Then
                                mCONCEPTO_GR = gPARAMS02.FondoAhorroCp
                                mTOPE_ = mTRAB.SueldoDiario * mIMSS_BASE * mCONCEPTO_GR
                            End If
                            If gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then

                                mCONCEPTO_GR = gPARAMS02.FondoAhorroCc / mFACTD_SE

                                mTOPE_ = mCONCEPTO_GR * mIMSS_BASE
                            End If
                        End If
                        ' The computed day base is stored in Cap1 of 42, but Capturado is not set
                        ' here.
                        mCONCEPTOS.Item("42").Cap1 = mIMSS_BASE

                        '29022016
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                            ' Mode F without IsFiniquito discards the computed amount the same way
                            ' as on the captured path.
                            mTOPE_ = 0
                            mCONCEPTOS.Item("42").Cap1 = 0
                            mCONCEPTOS.Item("42").Cap2 = 0
                            mCONCEPTOS.Item("42").Cap3 = 0
                            mCONCEPTOS.Item("42").Total = 0
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                        '*****************************

                        If mTOPE_ > DIAS_TOPE Then mTOPE_ = DIAS_TOPE
                        ' The amount is first capped at DIAS_TOPE, and then Exento is bounded by
                        ' the room. For example, an amount of 2000 with DIAS_TOPE 1950 and room
                        ' 900 gives Total 1950, Exento 900 and 1050 taxable.
                        If mTOPE_ > mEXCEDENTE Then
                            mCONCEPTOS.Item("42").Exento = mEXCEDENTE
                        Else
                            mCONCEPTOS.Item("42").Exento = mTOPE_
                        End If

                    Else
                        Exit Function
                    End If

                End If


                '29022016
                '*****************************
                mCONCEPTOS.Item("42").Total = mTOPE_
                ' Both paths meet here. EX42 mirrors Exento, and only the taxable difference Total
                ' − Exento is added to PSGR, which other concepts also accumulate into.
                mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Total + (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                '*****************************

                If mPERIODO.TipoNomina = 6 Then
                    ' Payroll type 6 zeroes 42 and EX42 after PSGR has already received the
                    ' taxable part, so that taxable part is taken back out of PSGR first.
                    mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Total - (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                    mCONCEPTOS.Item("42").Total = 0
                    mCONCEPTOS.Item("EX42").Total = 0
                    mCONCEPTOS.Item("42").Exento = 0
                    ' This is the only place the function writes 42's Gravado; on every other path
                    ' Gravado keeps its prior value.
                    mCONCEPTOS.Item("42").Gravado = 0
                End If

            Catch Err As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Only a captured value sets Total, using the first nonzero of Cap1, Cap2 and Cap3, or 0 when
    ''' all three are zero. Otherwise the prior Total stays. Exento and Gravado are both cleared,
    ''' and nothing is added to PGR1 or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODo As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                With .Item("42A")
                    If .Capturado = True _
                        Then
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

            Catch Err As Exception
                MessageBox.Show("p_42A_InteresesFondoAhorro : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes Total, and the whole Total is added to PGR1 as taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever of the two runs
    ''' last decides its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim mSDF As CLS_COLLECTION_CONCEPTOS : mSDF = mCONCEPTOS
                If mSDF.Item("43").Capturado = True Then mSDF.Item("43").Total = mSDF.Item("43").Cap1
                mSDF.Item("PGR1").Total = mSDF.Item("PGR1").Total + mSDF.Item("43").Total
                mSDF.Item("43").Exento = 0
                mSDF.Item("43").Gravado = mSDF.Item("43").Total - mSDF.Item("43").Exento
            Catch Err As Exception
                MessageBox.Show("p_43_ValesGasolina_() : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' A captured value takes the first nonzero Cap. Otherwise Total is the Saldo of balance 54
    ''' when that balance exists, and stays unchanged when it does not. Exento and Gravado are
    ''' zeroed, and no running total is touched.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mINDB As CLS_COLLECTION_CONCEPTOS : mINDB = mANUALES
                Dim mSDF As CLS_CONCEPTO : mSDF = mCONCEPTOS.Item("44")
                If mSDF.Capturado = True Then
                    If mSDF.Cap1 <> 0 Then
                        mSDF.Total = mSDF.Cap1
                    ElseIf mSDF.Cap2 <> 0 Then
                        mSDF.Total = mSDF.Cap2
                    ElseIf mSDF.Cap3 <> 0 Then
                        mSDF.Total = mSDF.Cap3
                    Else
                        mSDF.Total = 0
                    End If
                Else
                    ' The Nothing check keeps a worker without a 54 balance from raising an
                    ' exception; their Total is simply left as it was.
                    If mSALDOS.Item("54") IsNot Nothing Then mSDF.Total = mSALDOS.Item("54").Saldo
                End If
                mSDF.Exento = 0
                mSDF.Gravado = 0
            Catch Err As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Mirror of p_44 for concept 44A, with balance 54A as the fallback.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mINDB As CLS_COLLECTION_CONCEPTOS : mINDB = mANUALES
                Dim mSDF As CLS_CONCEPTO : mSDF = mCONCEPTOS.Item("44A")
                If mSDF.Capturado = True Then
                    If mSDF.Cap1 <> 0 Then
                        mSDF.Total = mSDF.Cap1
                    ElseIf mSDF.Cap2 <> 0 Then
                        mSDF.Total = mSDF.Cap2
                    ElseIf mSDF.Cap3 <> 0 Then
                        mSDF.Total = mSDF.Cap3
                    Else
                        mSDF.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then mSDF.Total = mSALDOS.Item("54A").Saldo
                End If
                mSDF.Exento = 0
                mSDF.Gravado = 0
            Catch Err As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Without capture, Total is the annual accumulation of 54 less half of 71's current Total. For
    ''' example, 12000 accumulated with 71 at 2000 gives 11000. 71 must already be computed, and
    ''' Exento and Gravado are not written here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mSDF As CLS_CONCEPTO : mSDF = mCONCEPTOS.Item("43")

                If mSDF.Capturado = True Then
                    If mSDF.Cap1 <> 0 Then
                        mSDF.Total = mSDF.Cap1
                    ElseIf mSDF.Cap2 <> 0 Then
                        mSDF.Total = mSDF.Cap2
                    ElseIf mSDF.Cap3 <> 0 Then
                        mSDF.Total = mSDF.Cap3
                    Else
                        mSDF.Total = 0
                    End If
                Else


                    mSDF.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))

                End If
            Catch Err As Exception
                MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same as the 43 liquidation but writes 43A. The fallback reads the same 54 and 71 values, so
    ''' 43 and 43A get equal Totals when neither is captured.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mSDF As CLS_CONCEPTO : mSDF = mCONCEPTOS.Item("43A")

                If mSDF.Capturado = True Then
                    If mSDF.Cap1 <> 0 Then
                        mSDF.Total = mSDF.Cap1
                    ElseIf mSDF.Cap2 <> 0 Then
                        mSDF.Total = mSDF.Cap2
                    ElseIf mSDF.Cap3 <> 0 Then
                        mSDF.Total = mSDF.Cap3
                    Else
                        mSDF.Total = 0
                    End If
                Else


                    mSDF.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))


                End If
            Catch Err As Exception
                MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Without capture, Total consolidates 44 + 44A + 28, so it must run after those are computed.
    ''' With Capturado set but all three Caps zero, no branch matches and Total keeps its previous
    ''' value.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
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
                End With
                ' The three source totals are zeroed on both paths, so the amount is carried only
                ' by 44Z. A captured 44Z therefore also discards the computed 44, 44A and 28
                ' values.
                mCONCEPTOS.Item("44").Total = 0
                mCONCEPTOS.Item("44A").Total = 0
                mCONCEPTOS.Item("28").Total = 0
                mCONCEPTOS.Item("44Z").Exento = 0
                mCONCEPTOS.Item("44Z").Gravado = 0
            Catch Err As Exception
                MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Produces concept 45 from a captured amount or from a rate applied to net days, caps it, and
    ''' splits the exempt part. 45 holds the full Total, 49 and EX49 receive the exempt part, and
    ''' PSGR gains the taxable remainder.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS


            Try
                Dim mPER As CLS_PERIODO : mPER = mPERIODO
                Dim mTRAB As CLS_TRABAJADORc : mTRAB = mTRABAJADOR
                Dim mCONS As CLS_COLLECTION_CONCEPTOS : mCONS = mCONCEPTOS
                Dim mINDB As CLS_COLLECTION_CONCEPTOS : mINDB = mANUALES
                Dim mSUELDO_TOPE As Double
                Dim mTOPE_EXENTO_ As Double
                Dim DIAS_TOPE As Double
                Dim mEXCEDENTE As Double
                Dim mTOTAL_DIAS As Double
                Dim mTOPE_GRAVABLE As Double
                Dim mIMSS_BASE As Double
                Dim mCONCEPTO_EX As Double
                Dim mCONCEPTO_GR As Double
                Dim mSDI_ As Double
                Dim mDIAS_MES As Integer
                Dim mFACTD_SE As Double = 0

                mSUELDO_TOPE = CDbl(IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                mTOPE_EXENTO_ = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                mFACTD_SE = CDbl(IIf(Mid$(mPER.Categoria, 1, 1) = "S", 7, 15))

                ' Net days this period are DVIG + DVAC + SEPD + DPEND − DAUS. Unlike p_42, DIASO
                ' does not offset the absences here.
                mTOTAL_DIAS = (mCONS.Item("DVIG").Total + mCONS.Item("DVAC").Total + mCONS.Item("SEPD").Total + mCONS.Item("DPEND").Total)
                mTOTAL_DIAS = (mTOTAL_DIAS - mCONS.Item("DAUS").Total)

                mEXCEDENTE = (mINDB.Item("DVIG").AcumuladoMensual + mINDB.Item("DVAC").AcumuladoMensual + mINDB.Item("SEPD").AcumuladoMensual + mINDB.Item("DPEND").AcumuladoMensual)
                mEXCEDENTE = (mEXCEDENTE - mINDB.Item("DAUS").AcumuladoMensual)

                mIMSS_BASE = mEXCEDENTE + mTOTAL_DIAS

                mDIAS_MES = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                ' The general cap is the tope base per net day; for example, base 100 over 13 days
                ' gives 1300.
                DIAS_TOPE = mSUELDO_TOPE * mTOTAL_DIAS

                ' The exempt room is one 30-day month of the exempt base, less the EX49 already
                ' accumulated this month, floored at 0. For example, base 100 gives 3000, and with
                ' 2500 already exempt 500 remains.
                mEXCEDENTE = mTOPE_EXENTO_ * 30  'MES


                '*****************************
                mEXCEDENTE = mEXCEDENTE - mINDB.Item("EX49").AcumuladoMensual

                mEXCEDENTE = IIf(mEXCEDENTE <= 0, 0, mEXCEDENTE)


                Dim mPAGO As Double = 0
                Dim mPAGO_EXENTO As Double

                If mCONCEPTOS.Item("45").Capturado Then
                    ' A captured Cap1 is not capped by DIAS_TOPE; only its exempt portion is
                    ' limited by the room.
                    mPAGO = mCONS.Item("45").Cap1
                    If mPAGO > mEXCEDENTE Then
                        mPAGO_EXENTO = mEXCEDENTE
                    Else
                        mPAGO_EXENTO = mPAGO
                    End If
                Else
                    If mTRAB.CategoriaFactor.Trim = "S" Then
                        If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                            mCONCEPTO_GR = gPARAMS02.ValesDespensaSp
                            ' In percentage mode the amount is salary × net days × rate, less the
                            ' 02G and 02T totals times the same rate. For example, 200 × 13 × 0.1
                            ' = 260, and with 02G at 100 and 02T at 0 the result is 250.
                            mPAGO = ((mTRAB.SueldoDiario * mTOTAL_DIAS) * mCONCEPTO_GR)
                            mPAGO = mPAGO - (mCONS.Item("02G").Total * mCONCEPTO_GR)
                            mPAGO = mPAGO - (mCONS.Item("02T").Total * mCONCEPTO_GR)

                        End If
                        'PERFIL DE SE

                        If gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                            ' In fixed mode the per-period amount is divided by 7 or 15 to get a
                            ' daily figure, then multiplied by net days: 300 / 15 × 13 = 260.
                            mCONCEPTO_GR = gPARAMS02.ValesDespensaSc / mFACTD_SE
                            mPAGO = mCONCEPTO_GR * mTOTAL_DIAS
                        End If
                    End If
                    If mTRAB.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                            mCONCEPTO_GR = gPARAMS02.ValesDespensaCp
                            mPAGO = ((mTRAB.SueldoDiario * mTOTAL_DIAS) * mCONCEPTO_GR)
                            mPAGO = mPAGO - (mCONS.Item("02G").Total * mCONCEPTO_GR)
                            mPAGO = mPAGO - (mCONS.Item("02T").Total * mCONCEPTO_GR)

                        End If
                        'PERFIL DE SE

                        If gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                            mCONCEPTO_GR = gPARAMS02.ValesDespensaCc / mFACTD_SE
                            mPAGO = mCONCEPTO_GR * mTOTAL_DIAS
                        End If
                    End If
                    ' The calculated amount is capped at DIAS_TOPE first, and only then is its
                    ' exempt part bounded by the monthly room.
                    If mPAGO > DIAS_TOPE Then mPAGO = DIAS_TOPE
                    If mPAGO > mEXCEDENTE Then
                        mPAGO_EXENTO = mEXCEDENTE
                    Else
                        mPAGO_EXENTO = mPAGO
                    End If
                End If
                ' When the amount is 0 or negative nothing is written, so 45, 49 and EX49 keep
                ' their earlier values and PSGR is unchanged.
                If mPAGO > 0 Then
                    mCONCEPTOS.Item("45").Total = mPAGO
                    mCONCEPTOS.Item("45").Exento = mPAGO_EXENTO
                    ' 49 and EX49 both take the exempt part, while PSGR gains only Total − Exento.
                    ' The Gravado of 45 is not written here.
                    mCONCEPTOS.Item("49").Total = mPAGO_EXENTO
                    mCONCEPTOS.Item("EX49").Total = mPAGO_EXENTO
                    mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Total + (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                End If

            Catch Err As Exception
                ' The worker's Clave is included so the message identifies which worker's
                ' calculation failed.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Adds a fully taxable 45A to PGR1, capped at the tope base times this period's net days.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim mCONS As CLS_COLLECTION_CONCEPTOS : mCONS = mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc : mTRAB = mTRABAJADOR
                Dim mINDB As CLS_COLLECTION_CONCEPTOS : mINDB = mANUALES
                Dim mPER As CLS_PERIODO : mPER = mPERIODO
                Dim mDIAS_MES As Integer
                Dim mDIAS_TRAB As Double
                Dim mINCI_MES As Double
                Dim mINCI_DIAS As Double
                Dim mDIAS_IMSS As Double
                Dim mINCI_IMSS As Double
                Dim mTOPE_GRAVABLE As Double
                Dim mIMSS_BASE As Double
                ' Total is reset first, so an uncaptured 45A always ends at 0 and adds nothing to
                ' PGR1.
                mCONCEPTOS.Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                mDIAS_MES = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                mDIAS_TRAB = mCONS.Item("DVIG").Total + mCONS.Item("DVAC").Total + mCONS.Item("SEPD").Total + mCONS.Item("DPEND").Total
                ' Net days are DVIG + DVAC + SEPD + DPEND less the absences not offset by DIASO.
                ' For example, 15 − (2 − 1) = 14 when only DVIG, DAUS and DIASO are nonzero.
                mDIAS_TRAB = (mDIAS_TRAB - (mCONS.Item("DAUS").Total - mCONS.Item("DIASO").Total))

                mDIAS_IMSS = (mINDB.Item("DVIG").AcumuladoMensual + mINDB.Item("DVAC").AcumuladoMensual + mINDB.Item("SEPD").AcumuladoMensual + mINDB.Item("DPEND").AcumuladoMensual)
                mDIAS_IMSS = (mDIAS_IMSS - (mINDB.Item("DAUS").AcumuladoMensual + mINDB.Item("DIASO").AcumuladoMensual))
                mIMSS_BASE = mDIAS_TRAB + mDIAS_IMSS

                mTOPE_GRAVABLE = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' The cap is the base times net days, e.g. 100 × 14 = 1400. A negative day count
                ' floors the cap at 0, which then forces 45A to 0.
                mTOPE_GRAVABLE = mTOPE_GRAVABLE * mDIAS_TRAB
                If mTOPE_GRAVABLE < 0 Then mTOPE_GRAVABLE = 0
                If mCONCEPTOS.Item("45A").Capturado = True Then mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1
                ' The cap applies to captured values as well.
                If mCONCEPTOS.Item("45A").Total > mTOPE_GRAVABLE Then mCONCEPTOS.Item("45A").Total = mTOPE_GRAVABLE
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("45A").Total
                mCONCEPTOS.Item("45A").Exento = 0
                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
            Catch Err As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & Err.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Runs only when gPARAMS02.Subsidio_Incap is set, and no Capturado check is made. Total comes
    ''' from the first nonzero Cap. Cap1 counts days at 40% of daily salary, so 3 days at 250 gives
    ''' 300. Cap2 counts days at full salary, and Cap3 is a direct amount. When all are zero, Total
    ''' is unchanged. Nothing is added to PGR1 or PSGR.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim mCONS As CLS_COLLECTION_CONCEPTOS : mCONS = mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc : mTRAB = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap Then
                    If mCONS.Item("46").Cap1 <> 0 Then
                        mCONS.Item("46").Total = (mTRAB.SueldoDiario * 0.4) * mCONS.Item("46").Cap1
                    ElseIf mCONS.Item("46").Cap2 <> 0 Then
                        mCONS.Item("46").Total = (mTRAB.SueldoDiario * mCONS.Item("46").Cap2)
                    ElseIf mCONS.Item("46").Cap3 <> 0 Then
                        mCONS.Item("46").Total = mCONS.Item("46").Cap3
                    End If
                    ' A Subsidio_Incap value of 1 makes the whole amount taxable, and 2 makes it
                    ' wholly exempt. Any other nonzero value leaves Exento and Gravado as they
                    ' were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mCONS.Item("46").Exento = 0
                        mCONS.Item("46").Gravado = mCONS.Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mCONS.Item("46").Exento = mCONS.Item("46").Total
                        mCONS.Item("46").Gravado = 0
                    End If
                End If
            Catch Err As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & Err.Message)
            End Try
        End With
    End Function

End Class
