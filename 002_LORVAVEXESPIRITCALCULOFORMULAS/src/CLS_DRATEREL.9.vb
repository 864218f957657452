' Computes the Totals of payroll deduction concepts for one worker and one period, and writes each
' result into the matching entry of the concept collection passed in. Most methods take a captured
' amount from Cap1 to Cap3 when the concept is marked Capturado. Otherwise they fall back to a
' rule driven by worker fields, gPARAMS02 settings, period flags and the monthly or bimonthly
' accumulations in the annual collection. The INFONAVIT credit method also counts absence and
' incapacity rows from the shared tables in MOD_TABLAS. d_66_SEGURO_VIVIENDA_ reads the Total of
' concept 56, and d_59_COMEDOREMPLEADOS_ reads concepts 40 and 41, so those must be computed first
' in the same run. Each method catches its own errors and shows them in a message box instead of
' passing them on.
Partial Public Class CLS_DRATEREL

    'CREDITO INFONAVIT
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim dias As Integer
                Dim DiasPeriodo As Double
                Dim DiasIntegrado As Double
                Dim Reembolso As Double
                Dim dtTemp As System.Data.DataRow()
                Dim FactorDescuento As Double = 0
                Dim salariominimozona As Double
                Dim umatrab As Double
                ' The month length comes from the period's start date, not from the period itself:
                ' a period starting in February 2024 gives 29 even if it is a fortnight. It is the
                ' divisor for the factor credit and the base for Reembolso.
                DiasPeriodo = System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                Dim C3 As Integer = 0
                ' C3 adds one extra day to the non-proportional day count. It applies only in a
                ' 31-day month, when the period category starts with Q or M, the period closes the
                ' month, the worker's CategoriaFactor is "C" and PagoConfianza is on. Example: 15
                ' counted days become 16.
                If (DiasPeriodo = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    C3 = 1
                End If
                With mCONCEPTOS
                    With .item("56")
                        ' Captured amounts override the calculation: the first non-zero of Cap1,
                        ' Cap2 and Cap3 wins, and all three at zero give a Total of 0.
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
                            ' A worker with Tipo_mov_infonavit equal to 1 gets a Total of 0.
                            ' Credit types outside 1 to 4 leave the Total as it was.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4) Then
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        ' Proportional mode starts from the worker's own INFONAVIT
                                        ' day count and subtracts absence and incapacity days
                                        ' recorded since the credit started.
                                        DiasIntegrado = mTRABAJADOR.DiasCalculoInfonavit
                                        Dim sqlDescuentos As String
                                        ' Builds a DataTable.Select filter with single quotes
                                        ' doubled in the worker key so that it cannot break the
                                        ' string literal. The dates are compared as text in
                                        ' dd/MM/yyyy form, and each matching row of the listed
                                        ' absence types counts as one day.
                                        sqlDescuentos = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                                "and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                        dtTemp = MOD_TABLAS.gdtFALTAS.Select(sqlDescuentos)
                                        dias = dtTemp.Length
                                        sqlDescuentos = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                                "and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                        ' Incapacity rows of types I, M and T in the same date
                                        ' range are added to the absence count.
                                        dtTemp = MOD_TABLAS.gdtINCAPACIDADES.Select(sqlDescuentos)
                                        dias += dtTemp.Length
                                        ' Example: 15 credit days, 2 absence rows and 1 incapacity
                                        ' row give 12. Any result of zero or less is clamped to 0,
                                        ' so the discount is never negative.
                                        DiasIntegrado = DiasIntegrado - dias
                                        If DiasIntegrado <= 0 Then
                                            DiasIntegrado = 0
                                        End If
                                    Else
                                        ' Without proportional mode, the days are the sum of the
                                        ' Totals of these five day concepts, so those must already
                                        ' be computed for this period.
                                        DiasIntegrado = mCONCEPTOS.item("DNOM").Total + mCONCEPTOS.item("DVAC").Total + mCONCEPTOS.item("DIASC").Total + mCONCEPTOS.item("DPEND").Total + mCONCEPTOS.item("SEPD").Total
                                        DiasIntegrado = DiasIntegrado + C3
                                    End If
                                    ' Types 1 and 4 apply a percentage of integrated salary.
                                    ' Credits granted on or before the cutoff date take the
                                    ' percentage from a table keyed by salary in multiples of the
                                    ' minimum wage, and later credits use ValorCredito directly as
                                    ' the percentage.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If oTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                            salariominimozona = CDbl(GetSalarioMinimo_(oTRABAJADOR, mPERIODO))
                                            ' Expresses integrated salary in multiples of the
                                            ' minimum wage. Example: 300 / 150 = 2. The filter
                                            ' then finds the row with lower bound below 2 and
                                            ' upper bound at or above 2, so the lower edge is
                                            ' exclusive and the upper edge inclusive.
                                            Dim ValorTablaLfi As Double = oTRABAJADOR.SueldoIntegrado / salariominimozona
                                            dtTemp = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & ValorTablaLfi & " AND Rango_superior >= " & ValorTablaLfi)
                                            If dtTemp.Length > 0 Then
                                                ' ValorCredito of 20, 25 or 30 picks the matching
                                                ' percentage column. Any other value is used as the
                                                ' factor itself. If no table row matches,
                                                ' FactorDescuento stays 0 and the Total becomes 0.
                                                If oTRABAJADOR.ValorCredito = 20 Then
                                                    FactorDescuento = CDbl(dtTemp(0).Item("20%"))
                                                ElseIf oTRABAJADOR.ValorCredito = 25 Then
                                                    FactorDescuento = CDbl(dtTemp(0).Item("25%"))
                                                ElseIf oTRABAJADOR.ValorCredito = 30 Then
                                                    FactorDescuento = CDbl(dtTemp(0).Item("30%"))
                                                Else
                                                    FactorDescuento = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            FactorDescuento = mTRABAJADOR.ValorCredito
                                        End If
                                        ' Percentage of integrated salary over the counted days.
                                        ' Example: factor 20, salary 300, 15 days gives 20 * 4500
                                        ' / 100 = 900.
                                        .Total = ((FactorDescuento * (mTRABAJADOR.SueldoIntegrado * DiasIntegrado)) / 100)
                                        ' Reembolso applies the same factor to every calendar day
                                        ' of the start month, for example 300 * 31 * 0.20 = 1860.
                                        Reembolso = (mTRABAJADOR.SueldoIntegrado * DiasPeriodo) * (FactorDescuento / 100)
                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then 'INFONAVIT POR FACTOR
                                        ' For factor credits ValorCredito is a monthly amount,
                                        ' prorated by counted days over days in the month.
                                        ' Example: 1500 / 30 * 15 = 750.
                                        .Total = mTRABAJADOR.ValorCredito / DiasPeriodo * DiasIntegrado
                                        Reembolso = mTRABAJADOR.ValorCredito
                                        Reembolso = Reembolso / 30 * DiasPeriodo
                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then 'INFONAVIT CUOTA FIJA
                                        ' Fixed-quota credits are priced in UMA daily values when
                                        ' Aplica_Uma is "SI", otherwise in the minimum wage. IIf
                                        ' evaluates both arguments before choosing.
                                        umatrab = CDbl(IIf(oTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                        ' ValorCredito times the daily value gives a monthly
                                        ' quota. Doubling it gives the bimester amount, which is
                                        ' spread over the bimester's days. Example: 100 * 30 * 2 /
                                        ' 61 * 15 is about 1475.41.
                                        .Total = (umatrab * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * DiasIntegrado
                                        Reembolso = (umatrab * mTRABAJADOR.ValorCredito)
                                        Reembolso = Reembolso / 30 * DiasPeriodo
                                    End If
                                End If
                            Else
                                .Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is only shown, so concept 56 keeps whatever Total it had when the
            ' exception occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Only a captured amount from Cap1 is taken. Without a capture the Total is not
                ' touched.
                If .item("56B").Capturado Then
                    .item("56B").Total = .item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is not checked here: the first non-zero Cap wins. If all three are
                ' zero, the previous Total stays instead of being reset to 0.
                If .item("56A").Cap1 <> 0 Then
                    .item("56A").Total = .item("56A").Cap1
                ElseIf .item("56A").Cap2 <> 0 Then
                    .item("56A").Total = .item("56A").Cap2
                ElseIf .item("56A").Cap3 <> 0 Then
                    .item("56A").Total = .item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same rule as the adjustment concept: first non-zero of Cap1, Cap2, Cap3, and no
                ' change when all are zero.
                If .item("56C").Cap1 <> 0 Then
                    .item("56C").Total = .item("56C").Cap1
                ElseIf .item("56C").Cap2 <> 0 Then
                    .item("56C").Total = .item("56C").Cap2
                ElseIf .item("56C").Cap3 <> 0 Then
                    .item("56C").Total = .item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    'CUOTA SINDICAL
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim sng_SalarioMinimoDf As Double
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                sng_SalarioMinimoDf = gPARAMS02.SalarioMinimoZona
                ' A capture takes precedence. Otherwise only workers with CategoriaFactor "S" are
                ' charged, and only when a non-zero percentage is configured.
                If .item("58").Capturado Then
                    .item("58").Total = .item("58").Cap1
                ElseIf oTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalPorcentaje <> 0 Then
                    ' Charged only while nothing has accumulated for 58 in the month, so at most
                    ' one period per month takes it. Example: daily salary 400 at 1% gives 4.
                    If oANUALES.item("58").AcumuladoMensual = 0 Then
                        mCONCEPTOS.item("58").Total = oTRABAJADOR.SueldoDiario * (gPARAMS02.CuotaSindicalPorcentaje / 100)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    'SEGURO DE VIDA CROC
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Only workers of companies "009" or "012" with CategoriaFactor "S" are
                ' considered. Everyone else keeps the existing Total.
                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .item("58A").Capturado Then
                            .item("58A").Total = .item("58A").Cap1
                        Else
                            ' Mid-month periods charge half of 69, which is 34.5. The month-end
                            ' period charges whatever is missing to reach 69, so 34.5 already
                            ' accumulated gives 34.5. Any overpayment floors at 0 rather than
                            ' giving a refund.
                            If oPERIODO.IsMesFin Then
                                .item("58A").Total = Math.Max(0, 69 - oANUALES.item("58A").AcumuladoMensual)
                            Else
                                .item("58A").Total = 69 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    'OTROS DESCUENTOS SINDICAL
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .item("58B").Capturado Then
                            .item("58B").Total = .item("58B").Cap1
                        Else
                            ' Same split as the life insurance concept with 5: 2.5 in mid-month
                            ' periods, and at month end the remainder to 5, never below 0.
                            If oPERIODO.IsMesFin Then
                                .item("58B").Total = Math.Max(0, 5 - oANUALES.item("58B").AcumuladoMensual)
                            Else
                                .item("58B").Total = 5 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim sngSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                Dim ssngMaximoPermitido As Double = sngSalarioMinimoDf * 2 * 1.2
                ' Resetting first means that a worker who is neither captured nor CategoriaFactor
                ' "C" ends with 0 instead of a leftover value.
                mCONCEPTOS.item("59").Total = 0
                If .item("59").Capturado Then
                    If .item("59").Cap1 <> 0 Then
                        .item("59").Total = .item("59").Cap1
                    ElseIf .item("59").Cap2 <> 0 Then
                        ' When only Cap2 is captured, it is multiplied by the Alimentos parameter
                        ' rather than used as an amount.
                        .item("59").Total = .item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Uncaptured "C" workers are charged the sum of the Totals of concepts 40
                        ' and 41, which must already be computed in this run.
                        mCONCEPTOS.item("59").Total = mCONCEPTOS.item("40").Total + mCONCEPTOS.item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ' SEGURO DE VIDA SINDICATURA
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Reset to 0 so that only a capture or the matching company and branch produce a
                ' charge.
                mCONCEPTOS.item("60A").Total = 0
                If .item("60A").Capturado Then
                    .item("60A").Total = .item("60A").Cap1
                ElseIf oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' The parameter amount applies only to CategoriaFactor "S" workers whose
                    ' company and branch keys are both "005".
                    If oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    'ANTICIPO SUELDO
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Runs whether or not the concept is captured: Cap1 is taken as days of daily
                ' salary and Cap2 as an extra amount. Example: 400 * 3 + 200 = 1400, and both at
                ' zero give 0.
                .item("61").Total = (oTRABAJADOR.SueldoDiario * .item("61").Cap1) + .item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pure capture concept: Cap1 becomes the Total, and nothing changes without a
                ' capture.
                If .item("63").Capturado Then
                    .item("63").Total = .item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    'OTRAS DEDUCCIONES
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets this deduction. There is no calculated fallback.
                If .item("65").Capturado Then
                    .item("65").Total = .item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Captured Cap1 wins. Otherwise a fixed 5 applies to CategoriaFactor "S" workers
                ' of company "001" whose TipoTrabajador is not "SMA".
                If .item("65A").Capturado Then
                    .item("65A").Total = .item("65A").Cap1
                ElseIf oTRABAJADOR.CategoriaFactor.Trim = "S" And oTRABAJADOR.ClaveCompania.Trim = "001" And oTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept: without Capturado the previous Total remains.
                If .item("65B").Capturado Then
                    .item("65B").Total = .item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Takes Cap1 when captured and leaves the Total alone otherwise.
                If .item("65C").Capturado Then
                    .item("65C").Total = .item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule, with Cap1 as the amount.
                If .item("65F").Capturado Then
                    .item("65F").Total = .item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    'SEGURO DE VIVIENDA VALOR DE SOLO POLIZA
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The housing insurance is charged only to workers whose credit discount (concept
                ' 56) is non-zero in this run, so d_56_CreditoInfonavit must run first.
                If .item("56").Total <> 0 Then
                    If .item("66").Capturado Then
                        If .item("66").Cap1 <> 0 Then
                            .item("66").Total = .item("66").Cap1
                        ElseIf .item("66").Cap2 <> 0 Then
                            .item("66").Total = .item("66").Cap2
                        ElseIf .item("66").Cap3 <> 0 Then
                            .item("66").Total = .item("66").Cap3
                        Else
                            ' With all three captures at zero this branch assigns Cap1, which is
                            ' 0.
                            .item("66").Total = .item("66").Cap1
                        End If
                    Else
                        ' The policy is collected across the bimester. Once the bimonthly
                        ' accumulation reaches the policy amount, no more is charged.
                        If oANUALES.item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If oPERIODO.IsBimestreFin Then
                                ' The bimester's last period charges the remainder. Example: a
                                ' policy of 300 spread over 4 periods charges 75 each, and at the
                                ' end 300 - 225 = 75 closes it exactly.
                                .item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oANUALES.item("66").AcumuladoBimestral
                            Else
                                .item("66").Total = gPARAMS02.PolizaSeguroInfonavit / oPERIODO.PeriodosBimestre
                            End If
                        Else
                            .item("66").Total = 0
                        End If
                    End If
                Else
                    .item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO HABITACION 
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept: Cap1 is the Total when Capturado is set.
                If .item("67").Capturado Then
                    .item("67").Total = .item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO POR RESPONSABILIDADES
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 produces this deduction.
                If .item("68").Capturado Then
                    .item("68").Total = .item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO POR DENTISTA
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Takes Cap1 when captured. Otherwise the existing Total is left.
                If .item("68A").Capturado Then
                    .item("68A").Total = .item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTOS DE TIENDA
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 becomes the Total.
                If .item("69").Capturado Then
                    .item("69").Total = .item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule as the other fixed deductions: Cap1 when captured, no
                ' change otherwise.
                If .item("70").Capturado Then
                    .item("70").Total = .item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

End Class
