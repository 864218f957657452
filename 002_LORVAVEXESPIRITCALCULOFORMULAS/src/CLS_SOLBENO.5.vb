' Computes payroll deduction and day-count concepts for one worker in one period, writing each
' result into the Total (and sometimes Cap1) of an entry in the mCONCEPTOS collection rather than
' returning it. Almost every method first checks the entry's Capturado flag and, when set, takes
' the captured Cap1 or Cap2 value instead of calculating. Calculated values draw on other
' concepts' Totals, on the global gPARAMS02 parameters and on the global tables gdtFALTAS,
' gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Call order therefore matters: 51B and 51C must be
' filled before concept 55 reads them, and 56 before 66. Each method catches any exception, shows
' it in a message box and returns, so a failure leaves the concept's Total as it was.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.PRO
Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "55 pension alimenticia"
    ''' <summary>
    ''' Food pension: a captured Cap1 wins; otherwise the calculation is delegated to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with this period's PERC, 51A, 52 and NOGR totals
    ''' and the sum of 51, 51B and 51C.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim c As Double
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                            ' Leaving here skips the kardex load and the shared calculation, so a
                            ' captured amount is never overwritten.
                            Exit Function
                        End If
                        ' Three earlier results are merged into one argument, e.g. 51 = 100, 51B =
                        ' 20 and 51C = 5 give c = 125; 51B and 51C come from
                        ' d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_, which must run
                        ' before this method.
                        c = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total

                        '''''''OBTIENE SUELDO INTEGRADO DE ESE RIUO DE SALARIOS.
                        mTRABAJADOR.LoadKardexBasico()
                        ' The arguments are positional, so their order must match the shared
                        ' method's signature; the six literal zeros fill slots this concept does
                        ' not use.
                        mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                               mCONCEPTOS.Item("PERC").Total, c, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)

                    End With
                End With
            End With

        Catch ex As Exception
            ' Any exception is only reported, so the caller carries on with the payroll run and
            ' Total keeps its earlier value.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "56 credito infonavit"
    ''' <summary>
    ''' Housing credit deduction for concept 56: a captured value wins, a Tipo_mov_infonavit of 1
    ''' forces zero, and credit types 1 to 4 are calculated from a day count times a per-type rate;
    ''' any other credit type leaves Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim rv As Double = 0
        Try


            With mPERIODO
                With mANUALES
                    With mTRABAJADOR
                        Dim xDiasLc, xSueldoDia, xDiasBase, xDescPorc As Double
                        Dim dtRowsM As DataRow()
                        Dim xSQL As String



                        ' Calendar days of the month holding the period start, 28 to 31, used to
                        ' scale monthly amounts to the real month length in the type 2 and type 3
                        ' branches.
                        xDiasBase = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                        '----- SE SUMA 1 DIA SI AFECTA EL DESCUENTO 
                        Dim xDiaExtra As Integer = 0
                        ' The extra day needs all five conditions at once: a 31-day month, a
                        ' category starting with Q or M, a period that closes the month, factor
                        ' "C" and PagoConfianza on; it is added only in the non-proportional day
                        ' count below.
                        If xDiasBase = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                            xDiaExtra = 1
                        End If


                        'Revisa si se calcula desde el inicio del credito infonavit
                        'esto ocurre solo en credito tradicional
                        With mCONCEPTOS.Item("56")
                            If .Capturado Then
                                .Total = .Cap1
                                'El Credito fue suspendido no se calcula
                            Else

                                ' Only a movement type of 1 reaches the zeroing branch at the end;
                                ' every other value continues to the credit-type checks.
                                If (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then

                                    ' A credit type outside 1 to 4 falls through with no
                                    ' assignment, so Total keeps whatever it held before.
                                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or
                                        mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then


                                        ' Proportional mode starts from the worker's own day count
                                        ' and subtracts one day for each absence or incapacity row
                                        ' dated from the credit start through the period end.
                                        If mTRABAJADOR.InfonavitProporcional Then

                                            xDiasLc = mTRABAJADOR.DiasCalculoInfonavit

                                            ''''AUSENTISMO CON PoSIBLE CORRECCION
                                            Dim xInc As Integer
                                            ' Each matching row in gdtFALTAS counts as one day;
                                            ' only the absence types F, O, P, R and S are counted,
                                            ' and the dates go into the filter formatted as
                                            ' dd/MM/yyyy.
                                            xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                            dtRowsM = gdtFALTAS.Select(xSQL)
                                            xInc = dtRowsM.Length

                                            ''''SE ELIMINAN LAS INCAPACIDADES
                                            xSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                            dtRowsM = gdtINCAPACIDADES.Select(xSQL)
                                            xInc = xInc + dtRowsM.Length

                                            ' For example, 60 calculation days minus 3 absence
                                            ' rows and 2 incapacity rows leave 55 days; the floor
                                            ' below keeps the count from going negative.
                                            xDiasLc = xDiasLc - xInc

                                            If xDiasLc <= 0 Then
                                                xDiasLc = 0
                                            End If
                                        Else

                                            ' Non-proportional mode sums five day concepts already
                                            ' computed for this period, so those must be filled
                                            ' before this method runs.
                                            xDiasLc = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                            xDiasLc = xDiasLc + xDiaExtra
                                        End If

                                        'Credito Tradicional
                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                            ' Credits granted on or before the cutoff date look up
                                            ' their percentage in the discount table; later
                                            ' credits use ValorCredito directly as the percentage.
                                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                                'GET MINIMUN SALARIES
                                                Dim xSalMinDf As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                                ' Integrated salary expressed as a multiple of that
                                                ' unit, e.g. 300 / 100 = 3.
                                                xDescPorc = mTRABAJADOR.SueldoIntegrado / xSalMinDf

                                                'Table INFONAVIT
                                                Dim dtRowsM2 As DataRow()
                                                ' A row matches when its lower bound is strictly
                                                ' below the multiple and its upper bound is at or
                                                ' above it, so a row with bounds 2 and 3 matches a
                                                ' multiple of 3 but not one of 2.
                                                dtRowsM2 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & xDescPorc & " AND Rango_superior >= " & xDescPorc)

                                                ' With no matching row rv stays 0, which makes the
                                                ' deduction below 0.
                                                If dtRowsM2.Length > 0 Then
                                                    ' ValorCredito values of 20, 25 and 30 pick the
                                                    ' table column of that name; any other value is used
                                                    ' as the percentage itself.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        rv = CDbl(dtRowsM2(0).Item("20%"))
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        rv = CDbl(dtRowsM2(0).Item("25%"))
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        rv = CDbl(dtRowsM2(0).Item("30%"))
                                                    Else
                                                        rv = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If


                                            Else
                                                rv = mTRABAJADOR.ValorCredito

                                            End If

                                            ' Percentage of the integrated salary for the counted
                                            ' days, e.g. rv 20, salary 300 and 15 days give 20 ×
                                            ' 300 × 15 / 100 = 900.
                                            .Total = rv * (mTRABAJADOR.SueldoIntegrado * xDiasLc) / 100
                                            xSueldoDia = (mTRABAJADOR.SueldoIntegrado) * 30 * (rv / 100)


                                            'Credio de VSM
                                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                            ' ValorCredito is treated as a 30-day amount and
                                            ' prorated by the counted days, e.g. 1500 / 30 × 15 =
                                            ' 750.
                                            .Total = (mTRABAJADOR.ValorCredito / 30) * xDiasLc
                                            xSueldoDia = .Total
                                            xSueldoDia = mTRABAJADOR.ValorCredito
                                            xSueldoDia = xSueldoDia / 30 * xDiasBase

                                            'Credito de Subcidio
                                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                            ' A positive FactorSubcidio takes the place of the
                                            ' minimum wage or UMA as the unit that ValorCredito
                                            ' multiplies.
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim xRango As Double
                                                xRango = gPARAMS02.FactorSubcidio

                                                ' Two months of factor × ValorCredito are spread
                                                ' over the bimester's days, e.g. factor 100 and
                                                ' ValorCredito 15 give 1500 × 2 / 61 × 15 ≈ 737.70;
                                                ' Dias_Bim must be nonzero for a finite result.
                                                .Total = (xRango * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * xDiasLc
                                                xSueldoDia = xRango * mTRABAJADOR.ValorCredito

                                                xSueldoDia = xSueldoDia / 30 * xDiasBase

                                            Else
                                                Dim xSalMinDf As Double
                                                ' Same choice of salary unit as in the
                                                ' traditional-credit branch, driven by AplicaUma.
                                                xSalMinDf = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                .Total = (xSalMinDf * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * xDiasLc

                                                xSueldoDia = xSalMinDf * mTRABAJADOR.ValorCredito

                                                xSueldoDia = xSueldoDia / 30 * xDiasBase
                                            End If
                                        End If


                                    End If
                                Else

                                    ' Movement type 1 forces a zero deduction whatever the credit
                                    ' type.
                                    .Total = 0
                                End If

                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "56A AJUSTE INFONAVIT"
    ''' <summary>
    ''' Only a captured amount is ever set here; with nothing captured, Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "58 cuota sindical"
    ''' <summary>
    ''' Union dues: a captured value wins; otherwise a fixed amount applies when CuotaSindicalMonto
    ''' is positive, and a positive CuotaSindicalPorcentaje then overrides it. If both parameters
    ''' are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            With mCONCEPTOS
                                If .Item("58").Capturado Then
                                    .Item("58").Total = .Item("58").Cap1
                                Else
                                    If gPARAMS02.CuotaSindicalMonto > 0.0# Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    If gPARAMS02.CuotaSindicalPorcentaje > 0.0# Then
                                        Dim xConc As Double
                                        ' Paid days are valid days plus SEPD minus absences, e.g.
                                        ' 15 + 0 − 2 = 13.
                                        xConc = .Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total

                                        ' The percentage parameter is applied as a fraction, not
                                        ' divided by 100: 13 days × 200 daily salary × 0.01 = 26.
                                        .Item("58").Total = xConc * mTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                                    End If
                                End If
                            End With

                        End With
                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "59 comedor empleados"
    ''' <summary>
    ''' Staff canteen: Cap1 is taken as a direct amount, Cap2 as a count of meals priced at
    ''' gPARAMS02.Alimentos (10 × 25 = 250), and no capture means zero.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The reset ensures an uncaptured concept ends at zero instead of keeping
                        ' an earlier value.
                        mCONCEPTOS.Item("59").Total = 0
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos

                            Else
                                mCONCEPTOS.Item("59").Total = 0

                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "60A SEGURO_VIDA_"
    ''' <summary>
    ''' Life insurance: a captured Cap1 wins; otherwise factor "S" takes the union premium and every
    ''' other factor the confidence premium, so this concept is always set.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If mTRABAJADOR.CategoriaFactor = "S" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaConfianza

                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "61 anticipo de sueldo"
    ''' <summary>
    ''' Salary advance: Cap1 counts days paid at SueldoDiario (3 × 200 = 600) while Cap2 is a direct
    ''' amount; Cap1 is checked first, and without a capture Total is untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado Then
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        Else
                            .Item("61").Total = 0

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function

#End Region
#Region "63 presamo caja de ahorro"
#Region "63 pres_caja_ahorro"
    ''' <summary>
    ''' Copies a captured Cap1 only; there is no calculated default for this loan.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try


    End Function
#End Region
#End Region
#Region "65 otras_deducciones"
    ''' <summary>
    ''' Copies a captured Cap1 only; an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try


    End Function

#End Region

#Region "66 seguro vivienda"
    ''' <summary>
    ''' Housing insurance is charged only when concept 56 came out nonzero, so d_56_CreditoInfonavit
    ''' must run first. Inside the innermost With, .Item reads mANUALES, so the amount already paid
    ''' in the bimester comes from the annual collection.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0.0# Then
                                If mCONCEPTOS.Item("66").Capturado Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                Else
                                    ' Once the accumulated amount reaches the policy premium,
                                    ' nothing more is charged in this bimester.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                        'Calcula el ultimo pago en el bimestre
                                        If mPERIODO.IsBimestreFin Then
                                            ' The last period of the bimester charges the exact
                                            ' remainder, e.g. a premium of 30 with 22.5 already
                                            ' paid gives 7.5, which also absorbs earlier rounding
                                            ' or missed periods.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        Else

                                            ' Other periods take an even share, e.g. 30 / 4 = 7.5;
                                            ' PeriodosBimestre must be nonzero.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If

                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0

                            End If
                        End With


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "68 responsibilidades"
    ''' <summary>
    ''' Copies a captured Cap1 only; with nothing captured, Total stays as it was.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "84 duplicado gafete"
    ''' <summary>
    ''' Copies a captured Cap1 only; no amount is calculated for this charge.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "85_ReposicionTarjetaVales_"
    ''' <summary>
    ''' Copies a captured Cap1 only; an uncaptured entry is left untouched.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "86_ReposicionTarjetaNomina_"
    ''' <summary>
    ''' Copies a captured Cap1 only; no calculated default exists.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "51x_REGLAMENTO_86_PTU"
    ''' <summary>
    ''' Fills 51B with the extra tax caused by items 08A, 31 and 31A when their Reglamento is 86.
    ''' Each item is spread into a monthly share and added to a 30-day salary base; the tax
    ''' difference per unit of that share becomes a rate, and the rate is applied to the item's full
    ''' amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oImpt1 As New CLS_IMPUESTOS
        Dim oImpt2 As New CLS_IMPUESTOS
        Dim oImpt3 As New CLS_IMPUESTOS
        Try


            With mCONCEPTOS
                Dim xDiasBase As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim xSbc As Double = mTRABAJADOR.SueldoDiario * 30
                Dim xSbcTot As Double
                Dim xISPT As Double
                Dim xRetISPT As Double
                Dim xDias86 As Double = 0
                Dim xDias86_08A As Double = 0
                Dim xDias86d As Double
                Dim xP14_2_tmp As Double

                ' The baseline tax on the salary alone is computed once and reused for every item;
                ' oImpt2 is recalculated for each item, and its ISPT is read right after each
                ' call.
                oImpt1.CalculoReglamento113SinSubsEmp_(xSbc)


                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else


                    ' The 08A result is kept apart in xDias86_08A, while 31 and 31A accumulate
                    ' into xDias86; both are added at the end.
                    If .Item("08A").Reglamento = 86 Then
                        xP14_2_tmp = .Item("08A").Total

                        ' Annual amount turned into a monthly share, e.g. 3650 / 365 × 30.4 = 304.
                        xDias86d = xP14_2_tmp / 365 * 30.4
                        xSbcTot = xSbc + xDias86d

                        oImpt2.CalculoReglamento113SinSubsEmp_(xSbcTot)


                        ' Tax caused only by the share, e.g. 560 with the share minus 500 without
                        ' it = 60.
                        xISPT = oImpt2.ISPT - oImpt1.ISPT

                        ' A zero share would divide by zero, so that item contributes nothing.
                        If xDias86d <> 0 Then
                            ' Rate per unit of the share, e.g. 60 / 304 ≈ 0.1974; applied to 3650
                            ' this gives about 720.39.
                            xRetISPT = xISPT / xDias86d
                            xDias86_08A = xP14_2_tmp * xRetISPT


                        Else
                            xDias86_08A = 0
                        End If
                    Else
                        xDias86_08A = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 (its Total minus EX31) is taxed.
                        xP14_2_tmp = .Item("31").Total - .Item("EX31").Total

                        xDias86d = xP14_2_tmp / 365 * 30.4

                        xSbcTot = xSbc + xDias86d

                        oImpt2.CalculoReglamento113SinSubsEmp_(xSbcTot)

                        xISPT = oImpt2.ISPT - oImpt1.ISPT

                        If xDias86d <> 0 Then
                            xRetISPT = xISPT / xDias86d
                            xDias86 += xP14_2_tmp * xRetISPT

                        Else
                            xDias86 += 0
                        End If
                    Else
                        xDias86 += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        xP14_2_tmp = .Item("31A").Total

                        xDias86d = xP14_2_tmp / 365 * 30.4

                        xSbcTot = xSbc + xDias86d

                        oImpt2.CalculoReglamento113SinSubsEmp_(xSbcTot)

                        xISPT = oImpt2.ISPT - oImpt1.ISPT

                        If xDias86d <> 0 Then
                            xRetISPT = xISPT / xDias86d
                            xDias86 += xP14_2_tmp * xRetISPT

                        Else
                            xDias86 += 0
                        End If
                    Else
                        xDias86 += 0
                    End If

                    ' Items whose Reglamento is not 86 add 0; a negative sum is raised to 0.
                    .Item("51B").Total = xDias86 + xDias86_08A

                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "51xx_REGLAMENTO_79 PTU"
    ''' <summary>
    ''' Fills 51C by applying the effective tax rate of one month's salary to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xDiasBase As Integer
        Dim xSbc As Double
        Dim xRetConstISPT As Double = 0
        Dim xP14_4 As Double
        Dim xDias79 As Double

        Dim oImpt1 As New CLS_IMPUESTOS
        Try


            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    xDiasBase = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Monthly base uses the real month length, e.g. 200 daily × 31 days = 6200; a
                    ' zero SueldoDiario makes the rate below undefined.
                    xSbc = mTRABAJADOR.SueldoDiario * xDiasBase

                    oImpt1.CalculoReglamento113_(xSbc)
                    ' Effective rate, e.g. tax 620 / 6200 = 0.1; with a PGR3 total of 1000 the
                    ' result is 100.
                    xRetConstISPT = oImpt1.ISPT / xSbc

                    xP14_4 = mCONCEPTOS.Item("PGR3").Total
                    xDias79 = xP14_4 * xRetConstISPT
                    .Total = xDias79






                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function
#End Region

    'DIAS_AGUINALDO_DIAS_PTU
#Region "DAGU DIAS AGUINALDO"
    ''' <summary>
    ''' Only a captured value is copied; with nothing captured the days are left as they were.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "DPTU DIAS PTU"
    ''' <summary>
    ''' Only a captured value is copied; with nothing captured, Total is not changed.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "DIASF DIAS FALTA   q1"
    ''' <summary>
    ''' Counts unjustified absences: a captured Cap1 wins; otherwise the count runs only when
    ''' PagoVigencia is "NO" and otherwise leaves Total untouched. Overridable, so derived classes
    ''' can replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasInjust As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim xSQL As String
                                Dim dtRowsA As DataRow()

                                Dim xDiaI As Date
                                Dim xDiaF As Date

                                ' Type "A" counts over the period's cutoff dates; any other type
                                ' uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xDiaI = mPERIODO.FechaCorteInicial
                                    xDiaF = mPERIODO.FechaCorteFinal
                                Else
                                    xDiaI = mPERIODO.FechaInicial
                                    xDiaF = mPERIODO.FechaFinal
                                End If

                                ' A last movement inside the window moves its start forward, e.g.
                                ' a 1–15 window with a movement on the 10th counts only the 10th
                                ' through the 15th.
                                If mTRABAJADOR.FechaUltimoMov >= xDiaI And mTRABAJADOR.FechaUltimoMov <= xDiaF Then xDiaI = mTRABAJADOR.FechaUltimoMov


                                xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xDiaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xDiaF, "dd/MM/yyyy") & "') and (tipo ='F')"

                                dtRowsA = gdtFALTAS.Select(xSQL)
                                xDiasInjust = dtRowsA.Length
                                ' Payroll type "1" caps the count at 6 days, so 8 absence rows
                                ' still give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDiasInjust > 6 Then
                                    xDiasInjust = 6
                                End If
                                ' The count is also written to Cap1 without setting Capturado, so
                                ' later readers of Cap1 see the computed value.
                                mCONCEPTOS.Item("DIASF").Cap1 = xDiasInjust
                                mCONCEPTOS.Item("DIASF").Total = xDiasInjust
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)

        End Try

    End Function
#End Region


End Class
