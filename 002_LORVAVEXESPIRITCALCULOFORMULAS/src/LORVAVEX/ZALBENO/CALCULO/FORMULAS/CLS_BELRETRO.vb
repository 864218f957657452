' Computes payroll deduction totals: each function receives a worker, a period and the concept
' collection keyed by concept code, and writes the Total of one deduction concept. Many of them
' copy a captured amount (Cap1) into Total when the concept is flagged Capturado and otherwise
' leave Total untouched. Others derive the total from other concepts' totals, so those concepts
' must be computed first: 55 uses PERC, 51, 51A, 52 and NOGR, 56 uses the day concepts, and 66
' uses 56. Shared inputs come from the global parameter object gPARAMS02 and the global tables
' gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Every function catches its own
' exceptions, shows them in a message box and returns, leaving Total as it stood.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MinetraLogic
Imports LORVAVEX.ZALBENO.FormulasPy

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

#Region "CALCULO DE DEDUCCIONES"

    'ANTICIPO FONDO DE AHORRO
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured amount is applied; when 54D is not captured its Total keeps whatever
        ' value it already had.
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado = True Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'pension alimenticia
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured amount overrides the calculated one; otherwise the total comes
                    ' from the shared pension calculation.
                    If .Item("55").Capturado = True Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        ' The worker's basic kardex is loaded before the calculation, which
                        ' receives only keys and totals from this method.
                        mTRABAJADOR.LoadKardexBasico()
                        ' The perception total and the totals of 51, 51A, 52 and NOGR are read as
                        ' they stand, so those concepts must already be computed in this run. Six
                        ' zeros fill the arguments this caller does not supply.
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, _
                                            .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the total of concept 56 from captured values or from the worker's credit type, days and
    ''' integrated salary. The parameters mANUALES, mSALDOS and mTIEMPoEXTRA are not read here.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDias As Double
        Dim mUMA As Double
        Dim mVSM As Double
        Dim mBim As Double
        Dim mImporteAjuste As Double
        Dim TablaValoresInfonavit As DataRow()
        Dim mValorMostrarInfonavit As Double = 0
        Try
            With mPERIODO
                ' mDias is the number of days in the month where the period starts, for example 28
                ' or 31.
                mDias = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                With mCONCEPTOS.Item("56")

                    ' With a capture, the first non-zero value among Cap1, Cap2 and Cap3 becomes
                    ' the total and the method leaves at once. If all three are zero, the total is
                    ' zero.
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            Exit Function
                        End If
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                            Exit Function
                        End If
                        If .Cap3 <> 0 Then
                            .Total = .Cap3
                            Exit Function
                        End If
                        .Total = 0
                    Else
                        ' A worker whose Tipo_mov_infonavit is 1 gets a zero total. For credit
                        ' types outside 1 to 4 the total is left unchanged.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                'SE CALCULA PROPORCIONAL
                                '
                                If mTRABAJADOR.InfonavitProporcional = True Then
                                    ' In proportional mode the day base starts from
                                    ' DiasCalculoInfonavit. It is then reduced by each absence and
                                    ' incapacity row dated from the credit start to the period
                                    ' end. The normal mode instead adds the day concepts DNOM,
                                    ' DVAC, DIASC, DPEND and SEPD.
                                    mBim = mTRABAJADOR.DiasCalculoInfonavit
                                    Dim sTExt As String
                                    Dim lRows() As DataRow
                                    Dim iRows As Integer
                                    ' The filter dates are formatted as day/month/year strings.
                                    ' Only absence rows of types F, O, P, R and S for this worker
                                    ' count.
                                    sTExt = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    ' Each matching row counts as one day, whatever the row holds.
                                    lRows = gdtFALTAS.Select(sTExt)
                                    iRows = lRows.Length

                                    'incap
                                    sTExt = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    ' Incapacity rows of types I, M and T in the same date range
                                    ' are added to the count.
                                    lRows = gdtINCAPACIDADES.Select(sTExt)
                                    iRows = iRows + lRows.Length
                                    ' Example: 60 base days, 3 absences and 2 incapacities give
                                    ' 55. The clamp keeps the base from going below zero when the
                                    ' rows outnumber the days.
                                    mBim = mBim - iRows
                                    If mBim <= 0 Then mBim = 0

                                    '
                                Else
                                    '
                                    'SE CALCULA NORMAL
                                    '
                                    mBim = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                End If
                                'SALARIO INTEGRADO MOVIMIENTO INFONAVIT
                                'VALOR DEL CREDITO $

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' For credits granted on or before the cutoff date, the
                                    ' percentage comes from the discount table by salary multiple.
                                    ' Later credits use ValorCredito directly as the percentage.
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        ' AplicaUma = "SI" selects UMA_Diario; any other value
                                        ' selects SalarioMinimoDf.
                                        mUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Example: integrated salary 400 and divisor 100 give 4.
                                        ' The table row chosen is the one where Rango_inferior < 4
                                        ' <= Rango_superior.
                                        mVSM = mTRABAJADOR.SueldoIntegrado / mUMA

                                        ' tabla de valores infonavit
                                        TablaValoresInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVSM & " AND Rango_superior >= " & mVSM)

                                        ' If no table row matches, mValorMostrarInfonavit stays 0,
                                        ' and so does the total.
                                        If TablaValoresInfonavit.Length > 0 Then
                                            ' Credit values 20, 25 and 30 pick the table columns
                                            ' "20%", "25%" and "30%" from the first matching row.
                                            ' Any other value is taken as the percentage itself.
                                            If (mTRABAJADOR.ValorCredito = 20) Then
                                                mValorMostrarInfonavit = TablaValoresInfonavit(0).Item("20%")
                                            ElseIf (mTRABAJADOR.ValorCredito = 25) Then
                                                mValorMostrarInfonavit = TablaValoresInfonavit(0).Item("25%")
                                            ElseIf (mTRABAJADOR.ValorCredito = 30) Then
                                                mValorMostrarInfonavit = TablaValoresInfonavit(0).Item("30%")

                                            Else
                                                mValorMostrarInfonavit = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        ' For credits granted after the cutoff date, ValorCredito
                                        ' is used as the percentage without a table lookup.
                                        mValorMostrarInfonavit = mTRABAJADOR.ValorCredito
                                    End If

                                    ' The percentage is applied to integrated salary times days.
                                    ' Example: 25 × (400 × 15) / 100 = 1500.
                                    .Total = ((mValorMostrarInfonavit * (mTRABAJADOR.SueldoIntegrado * mBim)) / 100)
                                    mImporteAjuste = (mTRABAJADOR.SueldoIntegrado * mDias) * (mValorMostrarInfonavit / 100)
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                    'VALOR DEL CREDITO ^ND
                                    .Total = (mTRABAJADOR.ValorCredito / mDias) * mBim
                                    ' For type 2 the total prorates ValorCredito by the days in
                                    ' the month. Example: 900 / 30 × 15 = 450.
                                    mImporteAjuste = mTRABAJADOR.ValorCredito
                                    mImporteAjuste = (mImporteAjuste / 30) * mDias
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    'SALARIO MINIMO VALOR DEL CREDITO . . . VECES SALARIO MINIMO
                                    mUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Division and multiplication run left to right here. Example:
                                    ' divisor 100, ValorCredito 10, Dias_Bim 60, 15 days and DAUS
                                    ' 0 give 100 × 10 × 2 / 60 × 15 = 500. DAUS days are added to
                                    ' the day base only for this type.
                                    .Total = (mUMA * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim * (mBim + mCONCEPTOS.Item("DAUS").Total)
                                    mImporteAjuste = (mUMA * mTRABAJADOR.ValorCredito)
                                    mImporteAjuste = (mImporteAjuste / 30) * mDias
                                End If

                            End If
                        Else
                            ' A worker whose Tipo_mov_infonavit is 1 gets no deduction.
                            .Total = 0
                        End If
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    'reembollso de infonavit
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 56B; without a capture its Total is left as it was.
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'AJUSTE BONOS INFONAVIT

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The total takes the first non-zero value among Cap1, Cap2 and Cap3, without
                ' checking Capturado. If all three are zero, Total is not changed.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                Else
                    If .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    Else
                        If .Item("56A").Cap3 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function





    'COMPLEMENTO SUELDO INFONAVIT
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                ' The same first-non-zero choice as 56A applies: Cap1, then Cap2, then Cap3.
                ' Capturado is not checked, and all zeros leave Total as it was.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                Else
                    If .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    Else
                        If .Item("56C").Cap3 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    'cuota sindical
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSalMin As Double
        'VALIDAR CUOTA SINDICAL
        Try
            With mCONCEPTOS
                ' mSalMin is chosen between UMA_Diario and SalarioMinimoDf but is not used in the
                ' total below.
                mSalMin = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    With mTRABAJADOR
                        ' Without a capture, only workers whose CategoriaFactor is "S" get the
                        ' fixed CuotaSindicalMonto, and only when that amount is non-zero. Other
                        ' workers keep their previous total.
                        If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    'seguro de vida cruzada croc
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The captured amount is applied only to workers whose CategoriaFactor is "S".
                    ' Others keep the previous total even if 58A was captured.
                    If .CategoriaFactor.Trim = "S" Then
                        If mCONCEPTOS.Item("58A").Capturado = True Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    'OTROS DESCUENTOS SINDICAL
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' As with 58A, the capture counts only for workers whose CategoriaFactor is
                    ' "S".
                    If .CategoriaFactor.Trim = "S" Then
                        If mCONCEPTOS.Item("58B").Capturado = True Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    'COMEDOR EMPLEADOS
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSalMin As Double
        Dim mPrecioMin As Double
        Try
            With mCONCEPTOS
                ' The minimum price derived here, twice the daily base times 1.2, is not used in
                ' the total.
                mSalMin = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mPrecioMin = (mSalMin * 2) * 1.2
                ' The total is reset first, so an uncaptured 59 always ends at zero.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity priced at gPARAMS02.Alimentos. Example: 3 × 40 = 120.
                        ' It applies only when Cap1 is zero.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    'SEGURO DE VIDA
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The total is reset first. A captured Cap1 wins; otherwise workers whose
                    ' CategoriaFactor is "S" get the parameter SeguroVidaSindicato, and all other
                    ' workers get zero.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    'ANTICIPO DE SUELDO
    'esta funcion hace el anticipo mensual igual y no lo toma proporcional con respecto a la quincena marcada
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Computed every time, captured or not: daily salary times the days in Cap1,
                    ' plus the fixed amount in Cap2. Example: 300 × 5 + 200 = 1700. Capturado is
                    ' not checked.
                    mCONCEPTOS.Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                    Exit Function
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    'OTRAS DEDUCCIONES
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Only a captured amount sets 65; without a capture its Total is left as it was.
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    'GASTOS FUNERARIOS
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' mSALDOS is not read; only a captured Cap1 sets the total.
                    If mCONCEPTOS.Item("65A").Capturado = True Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    'ANTICIPO DE CAJA CHICA
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 65B; without a capture its Total is left as it was.
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO LLAMADAS ENNEGOCIOS
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 65C; without a capture its Total is left as it was.
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function


    'REPOSICION DE TARJETA
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 65F; without a capture its Total is left as it was.
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    'seguro de vivienda clave 66
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Concept 66 applies only while concept 56 has a non-zero total, so 56
                        ' must be computed before this method.
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado = True Then
                                ' Captured values are tried in the order Cap1, Cap2, Cap3, and the
                                ' first non-zero one wins.
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                    Exit Function
                                End If
                                If .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                    Exit Function
                                End If
                                If .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                    Exit Function
                                End If
                                ' Reached only when all three captured values are zero, so the
                                ' total becomes zero.
                                .Item("66").Total = .Item("66").Cap1
                            Else
                                ' Without a capture, the policy amount is charged until the
                                ' bimonthly accumulation in mANUALES reaches
                                ' gPARAMS02.PolizaSeguroInfonavit. Once it reaches that amount,
                                ' the total is zero.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' At the end of a bimester only the remaining difference is
                                    ' charged. Example: policy 50 and accumulated 30 give 20. In
                                    ' other periods the full policy amount is charged.
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    End If
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    'HABITACION
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 67; without a capture its Total is left as it was.
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    'RESPONSABILIDADES
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 68; without a capture its Total is left as it was.
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 into the 68A total when captured; otherwise Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'ESTO QUITA EL CALCULO AUTOMATICO
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function


    'DESCUENTO TIENDA CLAVE 69
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Only a captured amount sets 69. The Exit Function only skips the remaining With
                ' blocks.
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                    Exit Function
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function


    'SEGURO DE AUTOMOVIL
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 70; without a capture its Total is left as it was.
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTOS POR CALZADO
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 71D; without a capture its Total is left as it was.
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    'para cobrar a los funcionarios y empleados

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount sets 72; without a capture its Total is left as it was.
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
