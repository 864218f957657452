' Payroll concept formulas that read and update one shared concept collection, looked up by string
' code, for a single worker and period. Most methods take a captured amount when the concept is
' flagged Capturado, or else derive one from the worker's daily salary, day-count concepts and
' global parameters in gPARAMS02, and then set Total, Exento and Gravado. Several methods also add
' their result into accumulator concepts such as PGR1, EXEN and EX44, so running one twice on the
' same collection counts it twice. p_44Z_LIQFAEMPTRAB_ has to run after the methods for 44, 44A
' and 28, because it sums those three and then zeroes them. Any exception is shown in a message
' box and swallowed, so the concepts touched before the failure keep their new values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

#Region " Conceptos "

    ''' <summary>
    ''' Works out concept 41C and copies it into 40B. When 41C is captured, Total is Cap1 times the
    ''' daily salary, so Cap1 2 with SueldoDiario 500 gives 1000. Otherwise only company 002,
    ''' category S, type SNA or SPA, in department 304 or 1022, earns one day of salary. Every other
    ''' worker keeps whatever 41C Total was already set.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MINCUENTA As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ''calculo
            With mCONCEPTOS

                If .Item("41C").Capturado = True Then
                    ' In both branches 40B becomes a copy of 41C with nothing exempt, so 40B
                    ' Gravado equals 41C Total.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    ' One day of salary is granted first and then taken away if the day counters
                    ' show any difference.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' For example, DAUS 2 and DIASO 2 give 0 here, so the premium stays as long as
                    ' DIASR is also 0.
                    MINCUENTA = .Item("DAUS").Total - .Item("DIASO").Total

                    ' The test is against zero, so a negative difference cancels the premium as
                    ' well. Any nonzero DIASR cancels it too.
                    If MINCUENTA <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' This runs for every worker, whichever branch applied, so the existing 41C Total
                ' is added into PGR1 even when neither branch changed it.
                mCONCEPTO = .Item("PGR1")
                mCONCEPTO.Total += .Item("41C").Total

                ' 41C is treated as fully taxable: Exento is 0 and Gravado equals Total.
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 41D, a captured Cap1 becomes Total. An uncaptured concept keeps its current Total.
    ''' Either way that Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ''calculo
            With mCONCEPTOS

                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                mCONCEPTO = .Item("PGR1")
                mCONCEPTO.Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 41D, applied to concept 41E: a captured Cap1 becomes Total, Total is added
    ''' to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ''calculo
            With mCONCEPTOS

                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                mCONCEPTO = .Item("PGR1")
                mCONCEPTO.Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out concept 42. A captured Cap1 is used as is. Otherwise the amount is daily salary
    ''' times counted days times a rate, limited by a cap that scales with the period's days. The
    ''' result is fully exempt, is mirrored into EX42 and is added to the running EXEN total.
    ''' MOD_CALCULO "F" clears concepts not marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
ByVal MOD_CALCULO As String)
        Dim mDVACTRABAJADAS As Double = 0.0R
        Dim mDVACTRABAJADAS2 As Double = 0.0R
        Dim mDVACTRABAJADAS3 As Double = 0.0R

        '
        Dim TOPE As Double
        Dim mFONDOAHORROEXENTO As Double
        Dim mFONDOAHORRO As Double
        Dim DIAS As Integer = 0
        Dim MINCUENTA As Double

        Dim PORCIENTO As Double
        Dim mVIGENTE As Double
        Dim mDVAC As Double
        '
        Dim FAhorro_Anual As Double
        Try
            '''''''''''''''''''DESARROLLO
            With mCONCEPTOS

                '''''''''''''''''ajustes''''''''''
                FAhorro_Anual = gPARAMS02.SalarioMinimoZona
                mDVAC = .Item("DVAC").Total
                ' In mode "F", vacation days (DVAC) are left out of both the cap and the counted
                ' days.
                If MOD_CALCULO = "F" Then
                    mDVAC = 0
                End If
                ' The cap is built per day. With SalarioMinimoZona 100, 100*30*10*0.13 = 3900, and
                ' dividing by 30 gives 130 per day. Fifteen counted days then give a cap of 1950.
                TOPE = FAhorro_Anual * 30 * 10 * 0.13
                TOPE = TOPE / 30 * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                DIAS = mPERIODO.Dias

                ' When captured, only Cap1 is read, and a zero Cap1 yields zero. Cap2 and Cap3 are
                ' ignored here.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mFONDOAHORRO = mCONCEPTOS.Item("42").Total
                    Else
                        mFONDOAHORRO = 0
                        mCONCEPTOS.Item("42").Total = mFONDOAHORRO
                    End If
                    ' In mode "F", a concept not flagged IsFiniquito has its captures wiped and
                    ' Capturado set to False, so a later pass treats it as uncaptured.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFONDOAHORRO = 0
                        mCONCEPTOS.Item("42").Cap1 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Cap2 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Cap3 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Total = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = mFONDOAHORRO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                Else
                    ' InStr returns a position, and a nonzero position counts as True under Option
                    ' Strict Off. The key is wrapped in commas, so the parameter list needs
                    ' leading and trailing commas, as in ",A,B,", for its first and last entries
                    ' to match. Exiting here leaves 42 as it was and adds nothing to EXEN.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                        Exit Function
                    End If
                    '''''''''''''''''ajustes''''''''''
                    mVIGENTE = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                    ' These are days credited on top of DVIG: vacation, DIASC, DPEND and SEPD.
                    mDVACTRABAJADAS3 = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    MINCUENTA = .Item("DAUS").Total - .Item("DIASO").Total
                    ' For example, DVIG 15 with no extra days, DAUS 2 and DIASO 0 gives 15 - 2 =
                    ' 13 counted days. A negative result is floored to 0 just below.
                    mVIGENTE = .Item("DVIG").Total + mDVACTRABAJADAS3 - MINCUENTA
                    If mVIGENTE <= 0 Then
                        mVIGENTE = 0
                    End If
                    ' Only the first character of the trimmed TipoTrabajador picks the rate: "S"
                    ' uses FondoAhorroSp, and anything else uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        PORCIENTO = gPARAMS02.FondoAhorroSp
                    Else
                        PORCIENTO = gPARAMS02.FondoAhorroCp
                    End If

                    ' With SueldoDiario 400, 13 days and a rate of 0.1, this gives 520. Cap1
                    ' records the 13 days that were used.
                    mFONDOAHORRO = mTRABAJADOR.SueldoDiario * mVIGENTE * PORCIENTO
                    .Item("42").Cap1 = mVIGENTE
                    .Item("42").Total = mFONDOAHORRO
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFONDOAHORRO = 0
                        mCONCEPTOS.Item("42").Cap1 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Cap2 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Cap3 = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Total = mFONDOAHORRO
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    If mFONDOAHORRO > TOPE Then
                        mFONDOAHORRO = TOPE
                    End If
                End If
                ' The final amount overwrites Total, is treated as fully exempt, and is copied
                ' into EX42 before being added to the shared EXEN accumulator.
                .Item("42").Total = mFONDOAHORRO
                .Item("EX42").Total = mFONDOAHORRO

                .Item("EXEN").Total += .Item("EX42").Total

                .Item("42").Exento = mFONDOAHORRO
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                '///QUINCENA 2 - FIN DE AÑO Y FINIQUITO********************
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' For 42A, a captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all
    ''' three are zero. An uncaptured concept keeps its Total. Exento and Gravado are both set to 0,
    ''' and nothing is added to any accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("42A")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 41D, applied to concept 43 with a shorter parameter list: a captured Cap1
    ''' becomes Total, Total is added to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ''calculo
            With mCONCEPTOS

                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                mCONCEPTO = .Item("PGR1")
                mCONCEPTO.Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 44, a captured concept takes the first nonzero Cap, and its Exento, Gravado and EX44 are
    ''' left untouched. An uncaptured concept takes the amount returned by GetFAEspecial, marks all
    ''' of it exempt and adds it to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFAESPECIAL As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTO2 As CLS_CONCEPTO
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS
        Try

            ''calculo
            mANUALES2 = mANUALES
            mTRABAJADOR2 = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44")

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' The shared lookup is keyed by worker key, payroll type key and the letter "T".
                ' p_44A_DevolucionFondoAhorroEmpresa makes the same call with "E".
                mFAESPECIAL = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR2.Clave.Trim, mTRABAJADOR2.ClaveTipoNomina.Trim, "T")
                mCONCEPTO.Total = mFAESPECIAL
                mCONCEPTO.Exento = mFAESPECIAL
                mCONCEPTO.Gravado = 0
                mCONCEPTO2 = mCONCEPTOS.Item("EX44")
                mCONCEPTO2.Total += mFAESPECIAL
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for 44A, using the "E" lookup. Both methods add
    ''' into EX44, so after both run EX44 holds their combined uncaptured amounts.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFAESPECIAL As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTO2 As CLS_CONCEPTO
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS
        Try

            ''calculo
            mANUALES2 = mANUALES
            mTRABAJADOR2 = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44A")

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mFAESPECIAL = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR2.Clave.Trim, mTRABAJADOR2.ClaveTipoNomina.Trim, "E")
                mCONCEPTO.Total = mFAESPECIAL
                mCONCEPTO.Exento = mFAESPECIAL
                mCONCEPTO.Gravado = 0
                mCONCEPTO2 = mCONCEPTOS.Item("EX44")
                mCONCEPTO2.Total += mFAESPECIAL
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This method writes concept 43, the same concept p_43_ValesGasolina_ writes, so whichever of
    ''' the two runs last decides its Total. A captured concept takes the first nonzero Cap.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ''calculo
            mCONCEPTO = mCONCEPTOS.Item("43")
            If mCONCEPTO.Capturado = True Then

                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' Division binds tighter than subtraction, so this is the annual accumulation of
                ' 54 minus half of 71. For example, 1000 - 200/2 = 900.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total) / 2
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same selection and the same uncaptured formula as the method for 43, but the result is
    ''' written to 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ''calculo
            mCONCEPTO = mCONCEPTOS.Item("43A")
            If mCONCEPTO.Capturado = True Then

                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total) / 2
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 44Z, the uncaptured Total is 44 + 44A + 28. Those three Totals are then zeroed in both
    ''' branches, so their own values are dropped even when 44Z was captured. A captured 44Z whose
    ''' three Caps are all zero keeps its previous Total, because that branch has no final Else.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("44Z").Capturado = True Then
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
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' 44Z is neither exempt nor taxable here: both fields are set to 0.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Works out concept 45 from the days in this period plus the days accumulated this month. The
    ''' rules differ by category, company and factor type. The result is capped at 15 days of the
    ''' minimum reference wage plus DPEND days, and the exempt part is copied into concept 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mPARAMETROS As CLS_PARAMS
        Dim mCALCULO20 As CLS_CONCEPTO

        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mPERIODO2 As CLS_PERIODO
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS
        '
        Dim mDVACTRABAJADAS As Double

        Dim mdiasLab As Double
        Dim mdiasLaborables As Double
        Dim mdiasAus As Double
        Dim mVALESORIGINAL As Double
        Dim mVALESAUX As Double
        Dim TOPE As Double
        '
        Dim VALESDESPENSA As Double
        Dim mdias2 As Double
        Dim mdias3 As Double

        Dim VALES As Double
        '
        Dim mPORCIENTO As Double
        Dim mVIGENTE As Double
        Dim mFALTAS As Double
        Dim mMINCUENTA As Double
        Dim TOPE_ANUAL As Double
        Dim SALARIO_MINIMO As Double

        Try
            '
            mPERIODO2 = mPERIODO
            mTRABAJADOR2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS
            mANUALES2 = mANUALES

            '''''ajustes para vales de despensa 15 diciembre de 2004'''
            mdias2 = mCONCEPTOS2.Item("DVIG").Total + mCONCEPTOS2.Item("DVAC").Total + mCONCEPTOS2.Item("SEPD").Total + mCONCEPTOS2.Item("DPEND").Total
            ' Days in the period are DVIG + DVAC + SEPD + DPEND, less the net of DAUS over DIASO.
            ' Unlike p_42_FondoAhorro, vacation days are counted here whatever the calculation
            ' mode.
            mdias2 = mdias2 - (mCONCEPTOS2.Item("DAUS").Total - mCONCEPTOS2.Item("DIASO").Total)

            ' A worker hired inside the period gets an inclusive day count from the hire date to
            ' the period end instead. Hired on the 10th with the period ending on the 15th gives 5
            ' + 1 = 6.
            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then mdias2 = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The same day formula is applied to the monthly accumulations of the annual
            ' collection.
            mdias3 = mANUALES2.Item("DVIG").AcumuladoMensual + mANUALES2.Item("DVAC").AcumuladoMensual + mANUALES2.Item("SEPD").AcumuladoMensual + mANUALES2.Item("DPEND").AcumuladoMensual
            mdias3 = mdias3 - (mANUALES2.Item("DAUS").AcumuladoMensual - mANUALES2.Item("DIASO").AcumuladoMensual)

            VALES = mdias2 + mdias3
            ' The number of days in the month of the period's start date is used to prorate the
            ' fixed amounts for company 009.
            mdiasLaborables = DateTime.DaysInMonth(Year(mPERIODO2.FechaInicial), Month(mPERIODO2.FechaInicial))
            ' Aplica_Uma must equal "SI" exactly to use UMA_Diario. Any other value uses
            ' SalarioMinimoDf.
            SALARIO_MINIMO = IIf(mTRABAJADOR2.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' For example, a reference wage of 100 with DPEND 0 gives a cap of 100 * 15 = 1500.
            TOPE_ANUAL = SALARIO_MINIMO * ((15 * 1) + mCONCEPTOS2.Item("DPEND").Total)
            VALESDESPENSA = 0
            '''''''''''''''''''ajustes'''''''''''''''''''''''''

            '
            If mCONCEPTOS2.Item("45").Capturado = True Then
                If mCONCEPTOS2.Item("45").Cap1 <> 0 Then
                    VALESDESPENSA = mCONCEPTOS2.Item("45").Cap1
                Else
                    VALESDESPENSA = 0
                End If
            Else
                If mTRABAJADOR2.CategoriaFactor.Trim = "S" Then
                    ' Category S workers at any company except 009, 012, 002, 003 and 006 get the
                    ' percentage rule. Company 009 gets a fixed monthly amount, chosen by
                    ' TipoFactor and prorated by days. In a 30-day month, 160 / 30 * 15 gives 80.
                    ' The listed companies other than 009, and 009 with any other factor type, get
                    ' 0.
                    If mTRABAJADOR2.ClaveCompania.Trim <> "009" And mTRABAJADOR2.ClaveCompania.Trim <> "012" And mTRABAJADOR2.ClaveCompania.Trim <> "002" And mTRABAJADOR2.ClaveCompania.Trim <> "003" And mTRABAJADOR2.ClaveCompania.Trim <> "006" Then
                        mPORCIENTO = gPARAMS02.ValesDespensaSp
                        VALESDESPENSA = mTRABAJADOR2.SueldoDiario * mdias2 * mPORCIENTO
                    ElseIf mTRABAJADOR2.ClaveCompania.Trim = "009" And mTRABAJADOR2.TipoFactor.Trim = "SPB" Then
                        VALESDESPENSA = 160 / mdiasLaborables * mdias2
                    ElseIf mTRABAJADOR2.ClaveCompania.Trim = "009" And mTRABAJADOR2.TipoFactor.Trim = "SNB" Then
                        VALESDESPENSA = 375 / mdiasLaborables * mdias2
                    End If

                Else
                    If mTRABAJADOR2.ClaveCompania.Trim <> "009" Then
                        mPORCIENTO = gPARAMS02.ValesDespensaCp
                        ' Workers outside category S and outside company 009 also count DIASO days
                        ' in the percentage rule. Company 009 uses a fixed 0.08 of daily salary
                        ' per day.
                        VALESDESPENSA = mTRABAJADOR2.SueldoDiario * (mdias2 + mCONCEPTOS2.Item("DIASO").Total) * mPORCIENTO
                    ElseIf mTRABAJADOR2.ClaveCompania.Trim = "009" Then
                        VALESDESPENSA = mTRABAJADOR2.SueldoDiario * 0.08 * mdias2
                    End If
                End If
            End If

            If VALESDESPENSA > TOPE_ANUAL Then VALESDESPENSA = TOPE_ANUAL

            '''''''''''''''ajustes''''''''''

            mCONCEPTOS2.Item("45").Total = VALESDESPENSA
            VALES = IIf(mCONCEPTOS2.Item("45").Total <= TOPE_ANUAL, mCONCEPTOS2.Item("45").Total, TOPE_ANUAL)

            ' Because 45 is already capped, VALES equals 45 Total, so 49 Exento equals it and 45
            ' Gravado comes out as 0. 49 Gravado is not set here.
            mCONCEPTOS2.Item("49").Total = VALES
            mCONCEPTOS2.Item("49").Exento = VALES
            mCONCEPTOS2.Item("45").Gravado = mCONCEPTOS2.Item("45").Total - mCONCEPTOS2.Item("49").Exento
        Catch ex As Exception
            ' The message includes the worker key, read through the copy assigned at the start of
            ' the Try block.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR2.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


#End Region

End Class
