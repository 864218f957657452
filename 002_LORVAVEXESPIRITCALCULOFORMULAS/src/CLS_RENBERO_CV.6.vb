' Calculates payroll concepts for one employee. Each routine reads and writes entries of the
' shared concept collection mCONCEPTOS, keyed by code strings, and changes them in place; none
' returns a value. Most routines follow one pattern: a captured value (Cap1 to Cap3, when
' Capturado is set) overrides the computed amount, then Total, Exento and Gravado are set, and
' many add their total to the accumulator PGR1 or PSGR. Call order matters: p_44Z sums and then
' clears 44, 44A and 28, p_41C also writes 40B, and two routines write concept 43, so the later
' call wins. Exceptions are shown in a message box, and the collection keeps whatever was written
' before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS
Imports LORVAVEX.CORE.MANAGERS

Partial Public Class CLS_RENBERO_CV : Implements I_FORMULARIO
    ''' <summary>
    ''' Concept 41A is also mirrored into 53E and added to PGR1, so running this twice on the same
    ''' collection adds 41A to PGR1 twice.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' When captured, a nonzero Cap2 takes precedence over Cap1. When not captured,
                    ' Total keeps whatever value it already had and the bonuses below are added to
                    ' it.
                    If .Item("41A").Cap2 <> 0 Then ' PROYECCION 
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If


                With mTRABAJADOR
                    ' The bonus applies only at month end for company "012". It is chosen from
                    ' characters 5 to 7 of the trimmed position key, so "ABCD605X" yields "605"
                    ' and adds 100. A key shorter than five characters gives an empty string and
                    ' matches no code.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            ' All three groups test the same three characters against different
                            ' codes, so at most one bonus is added per call.
                            mCONCEPTOS.Item("41A").Total += 100
                        End If


                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If

                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or _
                            Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then ' SOLO CHOFERES 
                            mCONCEPTOS.Item("41A").Total += 80
                        End If

                    End If
                End With

                ' 53E receives the final 41A total, including any month-end bonus.
                .Item("53E").Total = .Item("41A").Total

                .Item("PGR1").Total += .Item("41A").Total

                ' Exento is forced to zero, so the whole amount is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With


        Catch Ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value uses Cap1. Otherwise only company "005" at branch "005" gets an amount. Any
    ''' other employee keeps the existing Total, which is still added to PGR1.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            ' This copies the captured Cap1 of 40B, not its computed Total.
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With


        Catch Ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of days multiplied by daily salary: Cap1 = 2 and SueldoDiario = 300 give
    ''' 600. In both branches the same amount is written to 40B with a fully taxable split. Only
    ''' 41C, not 40B, is added to PGR1 here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim xDIF As Double

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total '2017_10_31 CONTABILIZADO EN EL BONO
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    With mTRABAJADOR
                        ' CategoriaFactor is compared without Trim, unlike the other keys in this
                        ' condition.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And _
                        (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = mTRABAJADOR.SueldoDiario
                            ' The one-day award is forfeited when net absences are nonzero or
                            ' DIASR is nonzero. For example, DAUS 3 and DIASO 3 with DIASR 0 pays,
                            ' while DAUS 4 gives xDIF 1 and pays 0.
                            xDIF = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                            If xDIF <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then mCONCEPTOS.Item("41C").Total = 0

                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total '2017_10_31 CONTABILIZADO EN EL BONO
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With


        Catch Ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from captured Cap1, or keeps its existing value. It is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With


        Catch Ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This works the same way as 41D, for concept 41E.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With


        Catch Ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The savings fund amount is capped by a prorated limit. Its exempt part is capped by a
    ''' monthly ceiling reduced by the exemption already accumulated in EX42. The taxable remainder
    ''' goes to PSGR.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim xPERIODO_ As CLS_PERIODO
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xSALARIO_BASE_ICs As Double
        Dim xPROMEDIO_EXENTO As Double
        Dim xDIAS_VACACIONES As Double
        Dim xIMPORTE_EXENTO As Double
        Dim xDIAS_COMPUTAR As Integer
        Dim xDIAS_TRABAJADOS As Double = 0
        Dim xIMPORTE_DIVIDIR As Double
        Dim xDIAS_REALES As Double
        Dim xDIAS_AUSENTISMO As Double = 0
        Dim xFACTOR As Double

        Try
            xPERIODO_ = mPERIODO
            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS
            xANUALES = mANUALES
            ' This base feeds the prorated cap. The chosen value is UMA when AplicaUma is "SI",
            ' otherwise the minimum wage.
            xSALARIO_BASE_ICs = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' This separate base, chosen by the Exento_UMA flag, feeds only the exempt ceiling.
            ' The two bases can differ.
            Dim xSALARIO_BASE_IC_NEW As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'DIAS VACACIONES
            xDIAS_VACACIONES = xCONCEPTOS.Item("DVAC").Total
            ' In mode "F", vacation days drop out of both the prorated cap and the day count used
            ' below.
            If MOD_CALCULO = "F" Then
                xDIAS_VACACIONES = 0
            End If

            'IMPORTE_DIVIDIR 
            xIMPORTE_DIVIDIR = (xSALARIO_BASE_ICs * 30) * 10 * 0.13 ' 13 %

            ' NUEVO PROCESO
            xIMPORTE_DIVIDIR = (xIMPORTE_DIVIDIR / 30) * (xCONCEPTOS.Item("DNOM").Total + xDIAS_VACACIONES + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DIASO").Total)

            'IMPORTE_EXENTO 
            xIMPORTE_EXENTO = (xSALARIO_BASE_IC_NEW * 30 * 10) * 0.13 ' 13 %

            'IMPORTE EXENTO ACUMULAR LO QUE VENIA DE OTROS ANTES DE CREAR LA IHS (COMPATIBLE)
            xIMPORTE_EXENTO = xIMPORTE_EXENTO - xANUALES.Item("EX42").AcumuladoMensual

            ' With base 100, the monthly limit is 100*30*10*0.13 = 3900. The prorated cap is
            ' 3900/30 times (DNOM + vacation + SEPD + DPEND + DIASO). The exempt ceiling is 3900
            ' minus EX42 AcumuladoMensual, clamped at zero, so 4000 already accumulated leaves 0.
            If xIMPORTE_EXENTO <= 0 Then xIMPORTE_EXENTO = 0

            xDIAS_COMPUTAR = xPERIODO_.Dias

            'VALOR DEL IMPORTE EXENTO DEL FONDO DE AHORRO
            If mCONCEPTOS.Item("42").Capturado Then
                ' A captured amount is used as both Total and Exento. Neither cap is applied on
                ' this path.
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    xPROMEDIO_EXENTO = mCONCEPTOS.Item("42").Total
                Else
                    xPROMEDIO_EXENTO = 0
                    mCONCEPTOS.Item("42").Total = xPROMEDIO_EXENTO
                End If

                ' In mode "F", a concept not flagged IsFiniquito is zeroed and its capture is
                ' cleared, which changes the stored inputs as well as the result.
                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                    xPROMEDIO_EXENTO = 0
                    mCONCEPTOS.Item("42").Cap1 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Cap2 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Cap3 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Total = xPROMEDIO_EXENTO
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                xCONCEPTOS.Item("42").Exento = xPROMEDIO_EXENTO

            Else
                ' The department key is wrapped in commas, so "30" does not match ",304,". An
                ' entry at either end of the list matches only if the parameter string itself
                ' starts and ends with a comma. Exit Function also skips the EX42, PSGR, TE and
                ' executive steps below.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & xTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    'NO PAGA FONDO DE AHORRO
                    Exit Function
                Else
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & xTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    Else
                        'BASE PARA EL CALCULO DEL FONDO DE AHORRO 
                        xDIAS_REALES = xCONCEPTOS.Item("DVIG").Total + xDIAS_VACACIONES + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total

                        ' These are days worked, without DVIG. The earlier xDIAS_REALES value is
                        ' replaced two lines later.
                        xDIAS_TRABAJADOS = xDIAS_VACACIONES + xCONCEPTOS.Item("DIASC").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("SEPD").Total


                        ' Absences are net of DIASO, so only the absences beyond DIASO reduce the
                        ' day count.
                        xDIAS_AUSENTISMO = xCONCEPTOS.Item("DAUS").Total - xCONCEPTOS.Item("DIASO").Total


                        ' For example, DVIG 7, no worked days, DAUS 2 and DIASO 1 give 7 + 0 - 1 =
                        ' 6 days. A negative result is clamped to 0.
                        xDIAS_REALES = xCONCEPTOS.Item("DVIG").Total + xDIAS_TRABAJADOS - xDIAS_AUSENTISMO

                        If xDIAS_REALES <= 0 Then xDIAS_REALES = 0

                        ' The factor is FondoAhorroSp when the worker type starts with "S", and
                        ' FondoAhorroCp otherwise.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then xFACTOR = gPARAMS02.FondoAhorroSp Else xFACTOR = gPARAMS02.FondoAhorroCp

                        '2020/05/20 OPCION FONDO DE AHORRO 19
                        xPROMEDIO_EXENTO = (xTRABAJADOR.SueldoDiario * xDIAS_REALES) * xFACTOR

                        ' Cap1 holds the day count here, not an amount. Capturado is not set, so
                        ' later runs still compute the amount.
                        xCONCEPTOS.Item("42").Cap1 = xDIAS_REALES
                        xCONCEPTOS.Item("42").Total = xPROMEDIO_EXENTO


                        If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                            xPROMEDIO_EXENTO = 0
                            mCONCEPTOS.Item("42").Cap1 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Cap2 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Cap3 = xPROMEDIO_EXENTO : mCONCEPTOS.Item("42").Total = xPROMEDIO_EXENTO
                            mCONCEPTOS.Item("42").Capturado = False
                        End If

                        ' This cap also limits Total, because Total is reassigned from
                        ' xPROMEDIO_EXENTO after this block.
                        If xPROMEDIO_EXENTO > xIMPORTE_DIVIDIR Then xPROMEDIO_EXENTO = xIMPORTE_DIVIDIR


                        ' Exento is the smaller of the amount and the remaining ceiling. An amount
                        ' of 500 with 300 of ceiling left gives Exento 300, and 200 goes to PSGR.
                        If xPROMEDIO_EXENTO > xIMPORTE_EXENTO Then
                            xCONCEPTOS.Item("42").Exento = xIMPORTE_EXENTO
                        Else
                            xCONCEPTOS.Item("42").Exento = xPROMEDIO_EXENTO
                        End If

                    End If
                End If
            End If

            ' Total is overwritten with the possibly capped amount. EX42 then carries the exempt
            ' part, and PSGR receives Total minus EX42.
            xCONCEPTOS.Item("42").Total = xPROMEDIO_EXENTO
            xCONCEPTOS.Item("EX42").Total = xCONCEPTOS.Item("42").Exento

            '2019.07.09
            xCONCEPTOS.Item("PSGR").Total += (xCONCEPTOS.Item("42").Total - xCONCEPTOS.Item("EX42").Total)

            'SI ES TE SE BORRA EL FONDO DE AHORRO : 2019.02.04
            If xPERIODO_.TipoNomina = 6 Then '6 = TE
                ' Payroll type 6 clears 42 and EX42. This runs after PSGR has already been
                ' incremented above.
                xCONCEPTOS.Item("42").Total = 0
                xCONCEPTOS.Item("EX42").Total = 0
                xCONCEPTOS.Item("42").Exento = 0
                xCONCEPTOS.Item("42").Gravado = 0
            End If
            ' EJECUTIVAS

            If xTRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim xDR() As DataRow
                ' Single quotes in the key are doubled so the DataTable.Select filter string stays
                ' well formed.
                xDR = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim xCOMP_EJECUTIVA As Boolean = False
                ' A missing row or a DBNull value leaves the executive flag False.
                If xDR.Length > 0 Then xCOMP_EJECUTIVA = IIf(IsDBNull(xDR(0)("COMP_EJECUTIVA")) = False, xDR(0)("COMP_EJECUTIVA"), False)
                If xCOMP_EJECUTIVA Then
                    'TRABAJADORES CO-ADMINISTRATIVOS
                    If xCONCEPTOS.Item("13").Total > 0 Then
                        ' A positive concept 13 is reduced by the fund total and made fully
                        ' taxable. A fund larger than 13 makes 13 negative.
                        xCONCEPTOS.Item("13").Total -= xCONCEPTOS.Item("42").Total
                        xCONCEPTOS.Item("13").Exento = 0
                        xCONCEPTOS.Item("13").Gravado = xCONCEPTOS.Item("13").Total - xCONCEPTOS.Item("13").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three are
    ''' zero. When not captured, Total is kept. Exento and Gravado are both zero, and nothing is
    ''' added to PGR1 or PSGR.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

        Catch Ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from captured Cap1, or keeps its existing value. It is added to PGR1 as fully
    ''' taxable. p_43_LiquidacionFondoAhorroTrabajador writes the same concept.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value uses the first nonzero of Cap1 to Cap3. Otherwise Total is the current
    ''' saldo "54" when it exists, and stays unchanged when it does not.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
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
                    Else
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With


        Catch Ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This mirrors p_44 for concept 44A, reading saldo "54A".
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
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
                        If mSALDOS.Item("54A") IsNot Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With


        Catch Ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Total is the annual accumulation of 54 minus half of concept 71. For
    ''' example, 10000 - 3000/2 = 8500. Exento and Gravado are left as they were.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                Else '2016/12/09
                    '2017_01_03 DESCUENTO MEDIO AGUINALDO 
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, also from concept 54,
    ''' but writes 43A.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                Else '2016/12/09
                    '2017_01_03 DESCUENTO MEDIO AGUINALDO 
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with all three Cap values zero leaves Total unchanged. When not captured, the
    ''' total is 44 + 44A + 28, so 5000 + 5000 + 300 gives 10300. This must run after p_44 and
    ''' p_44A.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                ' The source concepts are cleared so the combined amount appears only once, in
                ' 44Z. Clearing happens even when 44Z was captured.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch Ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The voucher amount is capped at the monthly base. The exempt part is capped by a monthly
    ''' ceiling minus the exemption already accumulated in EX49. The exempt part is written to 45,
    ''' 49 and EX49, and the remainder goes to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Initialized so the Catch message can reference it. It is assigned on the first line
        ' inside Try, before anything there can fail.
        Dim xTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim xPERIODO_ As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xSALARIO_BASE_ICs As Double
        Dim xINGRESO_BASE_MENSUAL As Double
        Dim xSALARIO_BASE_IC_NEW As Double
        Dim xLIMITE_EXENTO_MENSUAL As Double
        Dim xDESPENSAS As Double
        Dim xIMPORTE_DESPENSAS As Double
        Dim xVALOR_DESPENSAS As Double
        Try
            xPERIODO_ = mPERIODO
            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS
            xANUALES = mANUALES

            xSALARIO_BASE_ICs = IIf(xCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            xSALARIO_BASE_IC_NEW = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' For example, with both bases at 100, the cap is 3000. The exempt ceiling is also
            ' 3000 before the EX49 accumulation is subtracted.
            xINGRESO_BASE_MENSUAL = xSALARIO_BASE_ICs * 30
            xLIMITE_EXENTO_MENSUAL = xSALARIO_BASE_IC_NEW * 30

            'acumular los exentos 
            xLIMITE_EXENTO_MENSUAL -= xANUALES.Item("EX49").AcumuladoMensual

            If xLIMITE_EXENTO_MENSUAL <= 0 Then xLIMITE_EXENTO_MENSUAL = 0 ' si rebasa mandar cero

            If xCONCEPTOS.Item("45").Capturado Then
                xDESPENSAS = xCONCEPTOS.Item("45").Cap1

                ' A captured Cap1 is taken as the full amount, and only its exempt part is capped.
                If xDESPENSAS > xLIMITE_EXENTO_MENSUAL Then
                    xVALOR_DESPENSAS = xLIMITE_EXENTO_MENSUAL
                Else
                    xVALOR_DESPENSAS = xDESPENSAS
                End If

            Else

                ' Without a capture, an amount is computed only when the period category starts
                ' with "S". Otherwise xDESPENSAS stays 0 and nothing is written.
                If Mid(xPERIODO_.Categoria, 1, 1) = "S" Then

                    xIMPORTE_DESPENSAS = IIf(xTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)

                    ' The monthly amount is prorated to seven days, so 1500 becomes 350.
                    xDESPENSAS = (xIMPORTE_DESPENSAS / 30) * 7

                    If xDESPENSAS > xINGRESO_BASE_MENSUAL Then
                        xDESPENSAS = xINGRESO_BASE_MENSUAL
                    End If

                    If xDESPENSAS > xLIMITE_EXENTO_MENSUAL Then
                        xVALOR_DESPENSAS = xLIMITE_EXENTO_MENSUAL
                    Else
                        xVALOR_DESPENSAS = xDESPENSAS
                    End If

                End If
            End If

            ' Concepts are written only for a positive amount, so an earlier Total survives a zero
            ' result. The Gravado of concept 45 is not set here.
            If xDESPENSAS > 0 Then
                xCONCEPTOS.Item("45").Total = xDESPENSAS
                xCONCEPTOS.Item("45").Exento = xVALOR_DESPENSAS

                xCONCEPTOS.Item("49").Total = xVALOR_DESPENSAS
                xCONCEPTOS.Item("EX49").Total = xVALOR_DESPENSAS
                ' For example, 350 with only 200 of ceiling left gives Exento 200, so 49 and EX49
                ' get 200 and PSGR gets 150.
                xCONCEPTOS.Item("PSGR").Total += (xCONCEPTOS.Item("45").Total - xCONCEPTOS.Item("45").Exento)
            End If

        Catch Ex As Exception
            ' The employee key identifies which record failed. It assumes xTRABAJADOR was assigned
            ' before the failure.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & xTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
End Class
