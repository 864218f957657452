' Computes a set of payroll perception concepts for one worker and period by updating entries of
' the mCONCEPTOS collection in place. Each method takes a captured amount (Capturado, Cap1 to
' Cap3) or derives one from global parameters in gPARAMS02, the worker's data and the day-count
' concepts, then sets Total and splits it into Exento and Gravado. Several methods also add their
' taxable part to the running accumulators PGR1 or PGR2 with +=, so running a method twice in one
' calculation adds its amount twice. The aguinaldo and premium methods read DNOM, DPEND, DVIG,
' DAUS and DIAST, which need their values before these run. Any exception is only shown in a
' message box, and the concepts keep whatever was written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

#Region " Ayuda para 27B "
    ''' <summary>
    ''' Total is not reset here, so when 27B is not captured, whatever Total it already holds is
    ''' what gets added to PGR1 and marked taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The full Total goes to PGR1 because Exento is forced to zero; for example, a
                ' captured Cap1 of 500 gives Total 500, PGR1 plus 500 and Gravado 500.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Ayuda para 27D "
    ''' <summary>
    ''' Follows the same flow as 27B, except that Total is cleared first, so an uncaptured 27D
    ''' contributes zero to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERI As CLS_PERIODO
                oPERI = mPERIODO
                'CALCULO
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Ayuda para 27E "
    ''' <summary>
    ''' Same flow as 27D for concept 27E: cleared, set from Cap1 only when captured, added in full
    ''' to PGR1 and entirely taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERI As CLS_PERIODO
                oPERI = mPERIODO
                'CALCULO
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Ayuda para 28 "
    ''' <summary>
    ''' Same flow as 27D for concept 28, with the whole amount added to PGR1 as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERI As CLS_PERIODO
                oPERI = mPERIODO
                'CALCULO
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " BONO "
    ''' <summary>
    ''' Same flow as 27D for concept 29. p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and also
    ''' adds its Total to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERI As CLS_PERIODO
                oPERI = mPERIODO
                'CALCULO
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " BONO PRODUCTIVIDAD "
    ''' <summary>
    ''' Same flow as 27D for concept 29B, with the whole amount added to PGR1 as taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERI As CLS_PERIODO
                oPERI = mPERIODO
                'CALCULO
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Otras Percepciones "
    ''' <summary>
    ''' Writes the same concept key 29 as p_29_BONO_, but ignores Capturado and takes the first
    ''' nonzero of Cap1, Cap2, Cap3. When all three are zero, Total is left as it was and that value
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " AGUINALDO "
    ''' <summary>
    ''' Annual-style aguinaldo: when captured, Cap1 is a number of days multiplied by the daily
    ''' salary, and Cap2 is a direct amount used only when Cap1 is zero. The exempt part is limited
    ''' to 30 days of UMA or minimum wage minus what mANUALES already holds as annual exempt for
    ''' EX30. Only the taxable excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so a zero Cap1 yields a zero
                ' aguinaldo.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Exento_UMA picks the base for the 30-day exempt ceiling; with a daily base of 100
            ' the ceiling is 3000.
            Dim oTotalDiasAgui As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Compares the two amounts by their string form. A match sets the remaining exempt
            ' room to exactly zero; otherwise the exemption already used this year is subtracted
            ' from the ceiling.
            If CStr(oTotalDiasAgui) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                oTotalDiasAgui = 0
            Else
                oTotalDiasAgui = oTotalDiasAgui - mANUALES("EX30").AcumuladoAnual
            End If
            ' A negative remainder, which means more exemption was used than the ceiling allows,
            ' becomes zero, so the whole aguinaldo turns taxable.
            oTotalDiasAgui = IIf(oTotalDiasAgui <= 0, 0, oTotalDiasAgui)
            '30 AGUINALDO
            If mCONCEPTOS("30").Total > oTotalDiasAgui Then
                ' Over the remaining room: with room 2000 and Total 2500, EX30 and Exento become
                ' 2000, PGR2 gains 500 and Gravado is 500.
                mCONCEPTOS("EX30").Total = oTotalDiasAgui
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = oTotalDiasAgui
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' At or under the remaining room the whole amount is exempt, so PGR2 gains zero
                ' and Gravado is zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " AGUINALDO IMSS "
    ''' <summary>
    ''' Per-payroll aguinaldo: the exempt ceiling is 30 days of UMA or minimum wage on every call,
    ''' with no reduction for annual accumulations, and PGR2 is not touched. A captured Cap1 is
    ''' taken as an amount here, not as days. Otherwise the amount is prorated from the table's
    ''' aguinaldo days for the worker's type and seniority.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oDiasAguinaldoProporcionales As Integer
                Dim oFactorAguinaldo As Double
                Dim oPERI As CLS_PERIODO
                Dim oTRAB As CLS_TRABAJADORc
                Dim oFILT() As DataRow
                Dim oORDEN As Integer
                Dim oDiasAguinaldo As Integer
                Dim oDiasLimiteExento As Double
                oTRAB = mTRABAJADOR
                oPERI = mPERIODO
                Dim oDia30Exceto As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                oDiasLimiteExento = oDia30Exceto * 30
                ' Day count of the month containing the period's start date, for example 31 for a
                ' period starting in January; only used to decide the extra day below.
                Dim oDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(oPERI.FechaInicial), Month(oPERI.FechaInicial))
                'VERIFICAR SI YA EXISTE UN CONCEPTO DE AGUINALDO CAPTURADO
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' A Total exactly equal to the ceiling goes to the else branch, which gives
                    ' the same split: all exempt and zero taxable.
                    If oDiasLimiteExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = oDiasLimiteExento
                        .Item("30").Gravado = .Item("30").Total - oDiasLimiteExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else 'SI NO EXISTE, CALCULARLO
                    'CALCULAR DIAS ACUMULADOS DE AGUINALDO
                    oORDEN = 0
                    ' Adds one extra day only when every condition holds: a 31-day month, a
                    ' category starting with Q, a period that ends the month, a worker type
                    ' starting with C, and PagoConfianza enabled. And evaluates all operands, so
                    ' TipoTrabajador is read even when an earlier test fails.
                    If oDiasDelMes = 31 And Mid(oPERI.Categoria, 1, 1) = "Q" And oPERI.IsMesFin _
                        And Mid(oTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        oORDEN = 1
                    End If
                    ' Completed years plus one: a hire late in one year and a period ending
                    ' early in the next gives 0 + 1 = 1.
                    oDiasAguinaldoProporcionales = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The seniority value is compared as quoted text against antiguedad, and only
                    ' the first matching row is used.
                    oFILT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & oDiasAguinaldoProporcionales & "'")
                    ' With no matching row, oDiasAguinaldo and oFactorAguinaldo stay at zero, so
                    ' the computed Total, Exento and EX30 all become zero.
                    If (oFILT.Length > 0) Then
                        oDiasAguinaldo = oFILT(0).Item("dias_aguinaldo")
                        ' Converts yearly aguinaldo days into a per-day factor, for example 15
                        ' days gives 15 / 365, about 0.0411.
                        oFactorAguinaldo = oDiasAguinaldo / 365
                    End If
                    ' Cap1 is overwritten with the factor, so after this call Cap1 holds the
                    ' factor and not a captured amount.
                    .Item("30").Cap1 = oFactorAguinaldo
                    ' Factor times paid days times daily salary; for example, 15/365 times (DNOM
                    ' 15 + DPEND 0 + 0) times 400 gives about 246.58.
                    .Item("30").Total = oFactorAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + oORDEN) * oTRAB.SueldoDiario
                    'EXENTO DE AGUINALDO POR MES
                    If oDiasLimiteExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = oDiasLimiteExento
                        .Item("30").Gravado = .Item("30").Total - oDiasLimiteExento
                    End If
                    ' EX30 mirrors the exempt part so later steps can read it as its own concept.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " PTU "
    ''' <summary>
    ''' When captured, profit-sharing takes the first nonzero of Cap1, Cap2, Cap3, or zero; when not
    ''' captured, Total keeps its existing value. The exempt part is capped at 15 days of UMA or
    ''' minimum wage per call, and only the excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oLIMITEEXENTO As Double
            Dim oACUMULADOANUAL As Double
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            'CALCULO
            If oCONCEPTOS("31").Capturado Then
                If oCONCEPTOS("31").Cap1 <> 0 Then
                    oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap1
                ElseIf oCONCEPTOS("31").Cap2 <> 0 Then
                    oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap2
                ElseIf oCONCEPTOS("31").Cap3 <> 0 Then
                    oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap3
                Else
                    oCONCEPTOS("31").Total = 0
                End If
            End If
            'CALCULO DE LIMITE EXENTO
            oLIMITEEXENTO = IIf(oCONCEPTOS("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            'APLICAR EXENCION DEL 15 DEL SALARIO MINIMO
            If oCONCEPTOS("31").Total > oLIMITEEXENTO Then 'GRAVADO
                ' Over the ceiling: with a daily base of 100 the ceiling is 1500, so a Total of
                ' 2000 gives EX31 and Exento 1500, PGR2 plus 500 and Gravado 500.
                oCONCEPTOS("EX31").Total = oLIMITEEXENTO
                oCONCEPTOS("PGR2").Total += (oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total)
                oCONCEPTOS("31").Exento = oLIMITEEXENTO
                oCONCEPTOS("31").Gravado = oCONCEPTOS("31").Total - oCONCEPTOS("31").Exento
            Else 'EXENTO
                ' At or under the ceiling everything is exempt, and the PGR2 addition is zero.
                oCONCEPTOS("EX31").Total = oCONCEPTOS("31").Total
                oCONCEPTOS("PGR2").Total += (oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total)
                oCONCEPTOS("31").Exento = oCONCEPTOS("31").Total
                oCONCEPTOS("31").Gravado = oCONCEPTOS("31").Total - oCONCEPTOS("31").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Gratificacion Especial "
    ''' <summary>
    ''' Same flow as 27B: Total is not cleared when 31A is not captured, and the full Total is added
    ''' to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Gratificacion x Retiro "
    ''' <summary>
    ''' Captured amounts come from Cap1, or from Cap2 when Cap1 is zero; they go to PGR2 rather than
    ''' PGR1 and are fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " PREMIO DE PUNTUALIDAD "
    ''' <summary>
    ''' Punctuality premium: captured amounts are used as entered and are not capped. Otherwise the
    ''' amount comes from gPARAMS02 rates chosen by CategoriaFactor and is capped at the daily base
    ''' times DNOM. When neither rate for the category is positive, Total keeps its prior value
    ''' before the cap. The result is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            Dim oTOPE_UMA As Double
            Dim oUMA_DIARIO As Double
            Dim oSUELDO_NORMAL As Double
            Dim oSUELDO_NORMAL_UMA As Double

            With mTRABAJADOR
                ' AplicaUma equal to SI selects UMA as the daily base; any other value selects the
                ' minimum wage.
                oTOPE_UMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                oUMA_DIARIO = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            End With

            oSUELDO_NORMAL = mCONCEPTOS("DNOM").Total
            ' The cap is the daily base times normal paid days, for example 100 times 15 gives
            ' 1500; with DNOM zero the cap is zero.
            oSUELDO_NORMAL_UMA = oTOPE_UMA * oSUELDO_NORMAL

            'ASIGNACION DE CAPTURAS
            oCONCEPTO = mCONCEPTOS("40")
            With oCONCEPTO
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

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' The rate scales the daily base per worked day (DVIG minus DAUS); for
                            ' example, 100 times 0.1 times (15 minus 2) gives 130.
                            .Total = (oTOPE_UMA * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' The flat amount is used as is, but it is still subject to the cap
                            ' below.
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = (oTOPE_UMA * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as an amount for 15 days, so it is divided by 15 per
                            ' day; for example, 300 / 15 times 13 days gives 260.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                    End If

                    ' Any computed Total at or above the cap is replaced by the cap, so with DNOM
                    ' zero a non-negative Total becomes zero.
                    If .Total >= oSUELDO_NORMAL_UMA Then
                        .Total = oSUELDO_NORMAL_UMA
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region " PREMIO DE PUNTUALIDAD B A"
    ''' <summary>
    ''' When not captured, assigns fixed amounts by company key and position prefix. For company
    ''' 001, the amounts are cleared when there are unjustified absences. The company 005 rule is
    ''' checked last and is not affected by absences. When no rule matches, Total keeps its prior
    ''' value, and whatever results is added in full to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    Dim oFALTAS_INJUSTIFICADAS As Double


                    ' Unjustified absences are absences minus DIAST days, floored at zero; for
                    ' example, DAUS 2 and DIAST 1 leave 1, which zeroes the 001 amounts.
                    oFALTAS_INJUSTIFICADAS = .Item("DAUS").Total - .Item("DIAST").Total
                    oFALTAS_INJUSTIFICADAS = IIf(oFALTAS_INJUSTIFICADAS < 0, 0, oFALTAS_INJUSTIFICADAS)

                    With mTRABAJADOR

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS("40B").Total = 300
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS("40B").Total = 200
                        End If

                        ' The two-character prefix check matches any position key starting with
                        ' 32.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS("40B").Total = 200
                        End If


                        ' Repeats the three prefixes set above, so only workers who got one of
                        ' those amounts lose it for absences.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then

                            If oFALTAS_INJUSTIFICADAS > 0 Then
                                mCONCEPTOS("40B").Total = 0
                            End If

                        End If


                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then  'gasolinera
                            mCONCEPTOS("40B").Total = 100
                        End If

                    End With

                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)

        End Try
    End Function
#End Region

#Region " PREMIO DE ASISTENCIA "
    ''' <summary>
    ''' Attendance premium with the same flow and cap as p_40_PremioAsistencia's punctuality
    ''' counterpart, p_40_PremioPuntualidad. For workers whose category is not C, the per-15-day Sc
    ''' rate is checked before the Sp rate, which is the reverse of the punctuality order. The
    ''' result is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTOPE_UMA As Double
            Dim oUMA_DIARIO As Double
            Dim oSUELDO_NORMAL As Double
            Dim oSUELDO_NORMAL_UMA As Double
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim oTempValue As Double

            With mTRABAJADOR

                oTOPE_UMA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                oUMA_DIARIO = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            End With

            oSUELDO_NORMAL = mCONCEPTOS("DNOM").Total
            ' Same cap as the punctuality premium: the daily base times DNOM.
            oSUELDO_NORMAL_UMA = oTOPE_UMA * oSUELDO_NORMAL

            'ASIGNACION DE CAPTURAS
            oCONCEPTO = mCONCEPTOS("41")
            With oCONCEPTO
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

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = (oTOPE_UMA * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' For example, Sc 450 gives 30 per day, and with DVIG 15 and DAUS 0
                            ' that is 450 before the cap.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = (oTOPE_UMA * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If

                    ' Only computed amounts are capped; captured amounts set earlier bypass this
                    ' check.
                    If .Total >= oSUELDO_NORMAL_UMA Then
                        .Total = oSUELDO_NORMAL_UMA
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try


    End Function
#End Region

End Class
