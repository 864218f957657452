Partial Public Class CLS_NASAF
    Implements I_FORMULARIO
    '*********************************************************************************************************************
    '                           COLUMNA PERCEPCION   
    '*********************************************************************************************************************

    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                '-----------------------------------------------------------------------------------------------------
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                '-----------------------------------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = (.Item("29").Total - .Item("29").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function 'PERCEPCION 

    Public Overridable Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '***************************************************************************************************************
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                '------------------------------------------------------------------------------------------------------------
                Dim wEXENTOMENSUAL As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                wEXENTOMENSUAL = wEXENTOMENSUAL - mANUALES.Item("EX30").AcumuladoAnual
                wEXENTOMENSUAL = IIf(wEXENTOMENSUAL < 0, 0, wEXENTOMENSUAL)
                If wEXENTOMENSUAL = 0 Then wEXENTOMENSUAL = 0
                '------------------------------------------------------------------------------------------------------------
                If .Item("30").Total > wEXENTOMENSUAL Then
                    mCONCEPTOS.Item("EX30").Total = wEXENTOMENSUAL
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    mCONCEPTOS.Item("30").Exento = wEXENTOMENSUAL
                    mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
                Else
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function 'PERCEPCION 

    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim pr As CLS_PERIODO = mPERIODO
            Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wPTU_EXENTO_DIAS As Double
            Dim wPTU, wPTU_DIAS, wPTU_NOMINA, wTOTALPTU, wTOTALDIAS As Double
            '***************************************************************************************************************
            With cc
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                '------------------------------------------------------------------------------------------------------------
                'Se cambio el exento de acuerdo al Año.
                wPTU_EXENTO_DIAS = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                '------------------------------------------------------------------------------------------------------------
                If .Item("31").Total > wPTU_EXENTO_DIAS Then
                    cc.Item("EX31").Total = wPTU_EXENTO_DIAS
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                    mCONCEPTOS.Item("31").Exento = wPTU_EXENTO_DIAS
                    mCONCEPTOS.Item("31").Gravado = (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento)
                Else
                    mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                    mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                    mCONCEPTOS.Item("31").Gravado = (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function 'PERCEPCION 

    '*********************************************************************************************************************
    '                           PERCEPCIONES GRAVABLES CON ISR EXENTO
    '*********************************************************************************************************************

    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'PREMIO DE PUNTUALIDAD 
            Dim wConcepto01 As CLS_CONCEPTO
            '-------------------------------------------------------------------------------------------------------------
            Dim wSueldoDiario As Double
            Dim wUMA_DIARIO As Double
            Dim wNOM_PERCEPCION As Double
            Dim wEXENTO_UMA As Double
            Dim wGRAVADO_UMA As Double
            '-------------------------------------------------------------------------------------------------------------
            With mTRABAJADOR

                wUMA_DIARIO = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                wSueldoDiario = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                wNOM_PERCEPCION = mCONCEPTOS.Item("DNOM").Total
                wEXENTO_UMA = wUMA_DIARIO * wNOM_PERCEPCION
            End With
            '-------------------------------------------------------------------------------------------------------------
            With mCONCEPTOS("40")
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
                    '-------------------------------------------------------------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------------------------------------
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then

                            .Total = (wUMA_DIARIO * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)

                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        '-----------------------------------------------------------------------------------------------------------------
                        If gPARAMS02.PremioPuntualidadSp > 0 Then

                            .Total = (wUMA_DIARIO * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)

                        ElseIf (gPARAMS02.PremioPuntualidadSc > 0) Then

                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)

                        End If
                    End If

                    '-----------------------------------------------------------------------------------------------------------
                    If .Total >= wEXENTO_UMA Then .Total = wEXENTO_UMA
                End If
                .Exento = 0
                '-----------------------------------------------------------------------------------------------------------
                .Gravado = (.Total - .Exento)
            End With '40-PREMIO PUNTUALIDAD
        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try
    End Function 'p_40_PremioPuntualidad

    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'PREMIO DE ASISTENCIA 
            Dim wConcepto01 As CLS_CONCEPTO
            '-------------------------------------------------------------------------------------------------------------
            Dim wSueldoDiario As Double
            Dim wUMA_DIARIO As Double
            Dim wNOM_PERCEPCION As Double
            Dim wEXENTO_UMA As Double
            Dim wGRAVADO_UMA As Double
            '-------------------------------------------------------------------------------------------------------------
            With mTRABAJADOR
                wUMA_DIARIO = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                wSueldoDiario = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                wNOM_PERCEPCION = mCONCEPTOS.Item("DNOM").Total
                wEXENTO_UMA = wUMA_DIARIO * wNOM_PERCEPCION
            End With
            '-------------------------------------------------------------------------------------------------------------
            With mCONCEPTOS("41")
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
                    '-------------------------------------------------------------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------------------------------------
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        '---------------------------------------------------------------------------------------------------------------
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = (wUMA_DIARIO * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        '-----------------------------------------------------------------------------------------------------------
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            '-----------------------------------------------------------------------------------------------------------
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = (wUMA_DIARIO * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If

                    '-----------------------------------------------------------------------------------------------------------
                    If .Total >= wEXENTO_UMA Then .Total = wEXENTO_UMA
                End If
                .Exento = 0
                '-----------------------------------------------------------------------------------------------------------
                .Gravado = (.Total - .Exento)
            End With '41-PREMIO ASISTENCIA
            '**************************************************************************************************************
        Catch ex As Exception

            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try
    End Function 'p_41_PremioAsistencia

    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            Dim Days As Integer
            Dim wFAHORRO As Double
            Dim wDIAS_OTRAS_PERCEP As Double = 0
            Dim wDIASO As Double = 0


            '****************************************************************************************************************
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim wFA_GRAVADO_UMA As Double
                        Dim wUMA_DIARIO As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim wFA_EXENTO_UMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        '-------------------------------------------------------------------------------------------------------------------------------------
                        Dim wDias As Double = mCONCEPTOS.Item("DVAC").Total
                        Dim wDIAS_FA_MENSUAL As Double
                        Dim wDIAS_FA_PERIODO As Double
                        Dim wFA_MENSUAL As Double
                        Dim wFA_DIARIO As Double
                        Dim wDIAS_PER_FA As Double
                        Dim wPorcFondoAhorro As Double
                        Dim wDIASF As Double
                        '-------------------------------------------------------------------------------------------------------------------------------------
                        'SE ESTA APROVECHANDO ESTA CONDICION QUE SE LE ESTA DANDO A LOS DIAS, VACACIONES Y PRIMA 
                        'PARA QUE APLIQUE TAMBIEN EN CALCULO DE FINIQUITO, PARA PODER USAR CONCEPTOS DE NOMINA COMO
                        'SON DIAS, VACACIONES Y PRIMA, SE ASIGNA CON CERO PARA QUE EN CASO DE QUE NO CUMPLA CON LA 
                        'ANTIGUEDAD MINIMA PUEDA REMOVER ESOS DIAS DE AQUI Y NO QUEDEN INFLADOS EN EL CALCULO.
                        'SI PUEDE CALCULAR LA VACACIONES EN UN FINIQUITO ES PORQUE SI CUMPLE CON LA ANTIGUEDAD
                        'MINIMA EXIGIDA PARA TENER DIAS DE VACACIONES.
                        '-------------------------------------------------------------------------------------------------------------------------------------
                        If MOD_CALCULO = "F" Then wDias = 0
                        wDIAS_FA_MENSUAL = wUMA_DIARIO * 30 * 10 * 0.13
                        wDIAS_FA_PERIODO = (wDIAS_FA_MENSUAL / 30) * (.Item("DNOM").Total + wDias + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                        wFA_EXENTO_UMA = (wFA_EXENTO_UMA * 30 * 10 * 0.13)
                        wFA_EXENTO_UMA = wFA_EXENTO_UMA - mANUALES.Item("EX42").AcumuladoMensual
                        wFA_EXENTO_UMA = IIf(wFA_EXENTO_UMA <= 0, 0, wFA_EXENTO_UMA)
                        Days = mPERIODO.Dias
                        '------------------------------------------------------------------------------------------
                        'FAHORRO
                        '------------------------------------------------------------------------------------------
                        If mCONCEPTOS.Item("42").Capturado = True Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                wFAHORRO = mCONCEPTOS.Item("42").Total
                            Else
                                wFAHORRO = 0
                                mCONCEPTOS.Item("42").Total = wFAHORRO
                            End If

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                '----------------------------------------------------------------------------------------------------------------------
                                'SI ESTA EN CERO AUN DESPUES DEL PROCESO, QUIERE DECIR QUE ENTRO POR QUE TIENE FORMULA
                                '----------------------------------------------------------------------------------------------------------------------
                                wFAHORRO = 0 : mCONCEPTOS.Item("42").Cap1 = wFAHORRO : mCONCEPTOS.Item("42").Cap2 = wFAHORRO : mCONCEPTOS.Item("42").Cap3 = wFAHORRO : mCONCEPTOS.Item("42").Total = wFAHORRO : mCONCEPTOS.Item("42").Capturado = False
                            End If

                            '----------------------------------------------------------------------------------------------------------------------
                            If wFAHORRO > wFA_EXENTO_UMA Then
                                .Item("42").Exento = wFA_EXENTO_UMA
                            Else
                                .Item("42").Exento = wFAHORRO
                            End If
                            '----------------------------------------------------------------------------------
                        Else

                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then Exit Function

                            wDIAS_PER_FA = ((.Item("DVIG").Total + wDias + .Item("SEPD").Total + .Item("DPEND").Total))
                            wDIASF = (wDias + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total)
                            wDIAS_OTRAS_PERCEP = .Item("DAUS").Total - .Item("DIASO").Total

                            wDIAS_PER_FA = (.Item("DVIG").Total + wDIASF - wDIAS_OTRAS_PERCEP)
                            If wDIAS_PER_FA <= 0 Then wDIAS_PER_FA = 0
                            '----------------------------------------------------------------------------------------------------------
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                wPorcFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                wPorcFondoAhorro = gPARAMS02.FondoAhorroCp
                            End If
                            '-------------------------------------------------------------------------------------------------------------------------------------
                            wFAHORRO = mTRABAJADOR.SueldoDiario * wDIAS_PER_FA * wPorcFondoAhorro
                            .Item("42").Cap1 = wDIAS_PER_FA
                            .Item("42").Total = wFAHORRO

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                wFAHORRO = 0 : mCONCEPTOS.Item("42").Cap1 = wFAHORRO : mCONCEPTOS.Item("42").Cap2 = wFAHORRO : mCONCEPTOS.Item("42").Cap3 = wFAHORRO : mCONCEPTOS.Item("42").Total = wFAHORRO : mCONCEPTOS.Item("42").Capturado = False
                            End If


                            '-------------------------------------------------------------------------------------------------------------------------------------
                            If wFAHORRO > wDIAS_FA_PERIODO Then wFAHORRO = wDIAS_FA_PERIODO
                            If wFAHORRO > wFA_EXENTO_UMA Then
                                .Item("42").Exento = wFA_EXENTO_UMA
                            Else
                                .Item("42").Exento = wFAHORRO
                            End If
                        End If
                        '-------------------------------------------------------------------------------------------------------------------------------------
                        .Item("42").Total = wFAHORRO
                        .Item("EX42").Total = .Item("42").Exento
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                        '-------------------------------------------------------------------------------------------------------------------------------------
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function 'p_42-p_42_FONDO_AHORRO

    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****************************************************************************************************************
            With mCONCEPTOS.Item("44")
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    'AQUI SE REALIZO EL CALCULO DEL FONDO DE AHORRO
                    'EN FINIQUITO CON EL DEL ULTIMO PERIODO DE ANTIGUEDAD.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function 'p_44_DevolucionFondoAhorroTrabajador


    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'LIQUIDACION FONDO DE AHORRO
            '****************************************************************************************************************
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    'AQUI SE REALIZO EL CALCULO DEL FONDO DE AHORRO
                    'EN FINIQUITO CON EL DEL ULTIMO PERIODO DE ANTIGUEDAD.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function 'p_44A_DevolucionFondoAhorroEmpresa

    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '****************************************************************************************************************
            With mCONCEPTOS
                '****************************************************************************************************************
                'LIQUIDACION FONDO DE AHORRO EMP-TRAB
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
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function 'p_44Z_LIQFAEMPTRAB_

    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim wMESES As Double
            '-------------------------------------------------------------------------------
            Dim wVALES_DIAS As Double
            Dim wVALES_EXENTO_UMA As Double
            Dim wVALES_GRAVADO_UMA As Double
            '*****************************************************************************
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            '*****************************************************************
                            wMESES = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            wMESES = wMESES - (.Item("DAUS").Total - .Item("DIASO").Total)
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                wMESES = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim wMESESTOTAL As Double
                            wMESESTOTAL = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            wMESESTOTAL = wMESESTOTAL - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                            wMESESTOTAL += wMESES

                            Dim wDias_Mes As Integer
                            wDias_Mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            '-------------------------------------------------------------------------------------------------------------------------------

                            Dim wUMA_GRAVADO_QUINCENAL As Double
                            Dim wVALES_DIA As Double
                            Dim wUMA_DIARIO As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim wVALES_EXENTO_MENSUAL As Double
                            'SE CAMBIO EL PROCESO PARA PODER PARAMETRIZAR EL EXENTO CON UNA UMA O SMV
                            Dim wVALES_GRAVADO_DIARIO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            '----------------------------------------------------------------------------------------------------------------
                            wUMA_GRAVADO_QUINCENAL = wUMA_DIARIO * (15 + .Item("DPEND").Total)
                            wVALES_EXENTO_MENSUAL = wVALES_GRAVADO_DIARIO * 30
                            wVALES_EXENTO_MENSUAL = wVALES_EXENTO_MENSUAL - mANUALES.Item("EX49").AcumuladoMensual
                            wVALES_EXENTO_MENSUAL = IIf(wVALES_EXENTO_MENSUAL <= 0, 0, wVALES_EXENTO_MENSUAL)
                            '---------------------------------------------------------------------------------------------------------------
                            wVALES_DIAS = 0
                            '***************************************************************************************************************
                            If .Item("45").Capturado Then
                                wVALES_DIAS = .Item("45").Cap1
                                If wVALES_DIAS > wVALES_EXENTO_MENSUAL Then
                                    .Item("49").Exento = wVALES_EXENTO_MENSUAL
                                Else
                                    .Item("49").Exento = wVALES_DIAS
                                End If
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    Dim wPorcValesDespensa As Double
                                    wPorcValesDespensa = gPARAMS02.ValesDespensaSp
                                    wVALES_DIAS = mTRABAJADOR.SueldoDiario * wMESES * wPorcValesDespensa

                                    If wVALES_DIAS > wUMA_GRAVADO_QUINCENAL Then wVALES_DIAS = wUMA_GRAVADO_QUINCENAL
                                    If wVALES_DIAS > wVALES_EXENTO_MENSUAL Then
                                        .Item("49").Exento = wVALES_EXENTO_MENSUAL
                                    Else
                                        .Item("49").Exento = wVALES_DIAS
                                    End If
                                End If
                            End If
                            '***************************************************************************************************************

                            If wVALES_DIAS > 0 Then
                                .Item("45").Total = wVALES_DIAS
                                .Item("49").Total = .Item("49").Exento
                                .Item("EX49").Total = .Item("49").Exento
                                .Item("PSGR").Total += .Item("45").Total - .Item("49").Exento
                            End If

                        End With : End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function 'p_45_ValesDespensa

End Class
