Imports LORVAVEX.ESPIRIT.MOD_FUNCTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CALCULO
Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO
    Dim OPERACION As String

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mVAC_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVAC_PERIODO As CLS_PERIODO = mPERIODO


            If CONCEPTOS("01").Capturado = True Then
                If CONCEPTOS("01").Cap1 <> 0 Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                    CONCEPTOS("01").Total = mVAC_TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                Else
                    If CONCEPTOS("01").Cap2 <> 0 Then
                        CONCEPTOS("01").Total = CONCEPTOS("01").Cap2
                    Else
                        CONCEPTOS("01").Total = 0
                    End If
                End If
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    '---NO(se paga dias trabajados en la vigencia del periodo)

                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                Else
                    '--SI(se paga la totalidad del periodo)------

                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                End If

                If mVAC_TRABAJADOR.MovimientoEnPeriodoActual(mVAC_TRABAJADOR, mVAC_PERIODO.FechaInicial, mVAC_PERIODO.FechaFinal) = True Then

                    Dim mDIAFINMES As Integer = 0
                    If Mid(mVAC_PERIODO.Categoria, 1, 1) = "Q" And mVAC_PERIODO.Dias = 16 And mVAC_TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And mVAC_PERIODO.IsMesFin = True Then
                        mDIAFINMES = 1
                    End If

                    Dim MIMPORTE1 As Double = mVAC_TRABAJADOR.SueldoDiario * (mVAC_TRABAJADOR.DiasMovimiento - mDIAFINMES)
                    Dim MIMPORTE2 As Double = (mVAC_TRABAJADOR.SalarioAnterior * (CONCEPTOS("DVIG").Total - (mVAC_TRABAJADOR.DiasMovimiento - mDIAFINMES)))
                    CONCEPTOS("01").Total = MIMPORTE1 + MIMPORTE2

                Else
                    CONCEPTOS("01").Total = mVAC_TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                End If


            End If

            CONCEPTOS("01").Exento = 0
            CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento
            CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVAC_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("01A").Capturado = True Then
                CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap1
            Else
                CONCEPTOS("01A").Total = mVAC_TRABAJADOR.SueldoMensual

            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("01A").Total
            CONCEPTOS("01A").Exento = 0
            CONCEPTOS("01A").Gravado = CONCEPTOS("01A").Total - CONCEPTOS("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("01B").Capturado = True Then
                CONCEPTOS("01B").Total = CONCEPTOS("01B").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("01B").Total
            CONCEPTOS("01B").Exento = 0
            CONCEPTOS("01B").Gravado = CONCEPTOS("01B").Total - CONCEPTOS("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mVAC_CONCEPTO.Total = (mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS("DNOM").Total += mVAC_CONCEPTO.Cap1
                    mCONCEPTOS("SEPD").Total = mVAC_CONCEPTO.Cap1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    '---NO(se paga dias trabajados en la vigencia del periodo)

                    mVAC_CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1

                Else
                    '--SI(se paga la totalidad del periodo)------
                    mVAC_CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total

                End If

                mVAC_CONCEPTO.Total = (mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02A")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    mVAC_CONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    mVAC_CONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02B")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02C")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else

                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02D")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else

                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02E")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02F")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02G")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02H")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02I")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02P")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1
                Else
                    mVAC_CONCEPTO.Total = 0
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mVAC_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02J")

            If mVAC_CONCEPTO.Capturado = True Then
                If mVAC_CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = mVAC_CONCEPTO.Cap1
                    mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mVAC_CONCEPTO.Cap2 <> 0 Then
                        mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap2
                    Else
                        If mVAC_CONCEPTO.Cap3 <> 0 Then
                            mVAC_CONCEPTO.Total = mVAC_CONCEPTO.Cap3
                        Else
                            mVAC_CONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mVAC_CONCEPTO.Cap1 = mCONCEPTOS("DIASX").Total
                mVAC_CONCEPTO.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mVAC_CONCEPTO.Exento = 0
            mVAC_CONCEPTO.Gravado = mVAC_CONCEPTO.Total - mVAC_CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("03").Cap1 <> 0 Then
                CONCEPTOS("03").Total = CONCEPTOS("03").Cap1
            Else
                If CONCEPTOS("03").Cap2 <> 0 Then
                    CONCEPTOS("03").Total = CONCEPTOS("03").Cap2
                Else
                    If CONCEPTOS("03").Cap3 <> 0 Then
                        CONCEPTOS("03").Total = CONCEPTOS("03").Cap3
                    End If
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("03").Total
            CONCEPTOS("03").Exento = 0
            CONCEPTOS("03").Gravado = CONCEPTOS("03").Total - CONCEPTOS("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVAC_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVAC_PERIODO As CLS_PERIODO = mPERIODO
            Dim DT_TRABAJADOR As New DataTable
            Dim DR_TRABAJADOR As DataRow
            Dim mMONTO As Double = 0, CUARTOS As Integer = 0

            CONCEPTOS("04").Total = 0
            '----------------------CUARTOS EXTRAS-----------------------
            If CONCEPTOS("04").Capturado = True Then
                CONCEPTOS("04").Total = (CONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras)
                CONCEPTOS("04").Total += CONCEPTOS("04").Cap2
            Else
                DT_TRABAJADOR = CalculoCuartosExtras(mVAC_TRABAJADOR.ClaveCompania.Trim(), mVAC_TRABAJADOR.Clave.Trim(), mVAC_PERIODO.FechaInicial, mVAC_PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                If DT_TRABAJADOR IsNot Nothing Then
                    If DT_TRABAJADOR.Rows.Count > 0 Then
                        'Asignamos los valores
                        DR_TRABAJADOR = DT_TRABAJADOR.Rows(0)
                        mMONTO = IIf(Not IsDBNull(DR_TRABAJADOR("COSTO_TOTAL")), DR_TRABAJADOR("COSTO_TOTAL"), 0)
                        CUARTOS = IIf(Not IsDBNull(DR_TRABAJADOR("TOTAL_CUARTOS")), DR_TRABAJADOR("TOTAL_CUARTOS"), 0)
                    End If

                    CONCEPTOS("04").Cap1 = CUARTOS
                    CONCEPTOS("04").Total = mMONTO

                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("04").Total
            CONCEPTOS("04").Exento = 0
            CONCEPTOS("04").Gravado = CONCEPTOS("04").Total - CONCEPTOS("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
