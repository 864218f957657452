' Computes deduction and day-count concepts for one worker's payroll period. Each method looks up
' its concept by key in mCONCEPTOS: a captured concept (Capturado) takes its Total from the
' captured values, and otherwise the Total is derived from the worker, the period, the global
' parameters in gPARAMS02 and the global absence and incapacity tables. Some methods read Totals
' that other concepts must already hold, so call order matters. Concept 56 reads DNOM, DVAC,
' DIASC, DPEND and SEPD, 66 reads 56, 51B reads 08A, 31, EX31 and 31A, and 51C reads PGR3. Every
' method catches its own exceptions, shows the message in a message box and carries on, so a
' failure leaves the concept with whatever Total it had reached.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO
    'Objetivo : Definicion de suelos y funciones comunes al calculo de nomina, 

    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' dFaltas ends up as the number of days the Infonavit discount is charged for, not a count
        ' of absences.
        Dim dFaltas, dTotales As Double

        ' Calendar days in the month where the period starts; a period starting in a 31-day month
        ' gives 31.
        Dim iDiasMesPago As Double
        Dim iFaltasAc As Integer = 0
        Dim rRow() As DataRow
        Dim rFaltas() As DataRow
        Dim dFACTOR_DESCUENTO As Double
        Dim dvfs As Double

        Try

            With mPERIODO
                iDiasMesPago = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                iFaltasAc = 0
                ' Adds one extra day only when all of these hold: a 31-day month, a period
                ' category starting with Q or M, a month-end period, worker factor category C, and
                ' PagoConfianza switched on. The extra day only survives in the non-proportional
                ' branch, because the proportional branch overwrites iFaltasAc.
                Dim bPagoConfianza As Boolean = iDiasMesPago = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza
                If bPagoConfianza Then iFaltasAc = 1

            End With


            ' A captured amount in Cap1 replaces the whole calculation.
            With mCONCEPTOS("56")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    With mTRABAJADOR
                        ' A worker whose Tipo_mov_infonavit is 1 gets a zero discount.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then


                            ' Credit types 1 to 4 are handled. Any other type leaves Total as it
                            ' was.
                            If mTRABAJADOR.TipoCredito = 1 _
                            Or mTRABAJADOR.TipoCredito = 2 _
                            Or mTRABAJADOR.TipoCredito = 3 _
                            Or mTRABAJADOR.TipoCredito = 4 Then

                                'si el descuento de infonavit es proporcional a los dias laborados
                                If .InfonavitProporcional Then

                                    ' Proportional mode starts from the worker's own day count. It
                                    ' then subtracts absences and incapacities dated from the
                                    ' credit start date through the period end.
                                    dFaltas = .DiasCalculoInfonavit
                                    Dim sWhereFalta As String = "(cve146='" & .Clave.Trim & _
                                                                "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & _
                                                                "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & _
                                                                "') and (tipo IN ('F','O','P','R','S'))"
                                    ' Absence types F, O, P, R and S are counted, one row per day
                                    ' record.
                                    rFaltas = gdtFALTAS.Select(sWhereFalta)

                                    ' This assignment replaces the extra day set by the
                                    ' PagoConfianza check.
                                    iFaltasAc = rFaltas.Length

                                    Dim sWhere As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & _
                                                                "') and (FECHA>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & _
                                                                "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & _
                                                                "') and (tipo in ('I','M','T'))"

                                    ' Incapacities of types I, M and T are added to the same
                                    ' deduction count.
                                    rFaltas = gdtINCAPACIDADES.Select(sWhere)

                                    iFaltasAc += rFaltas.Length

                                    ' Example: 15 calculation days, 2 absences and 1 incapacity
                                    ' give 12 days. Results below zero are clamped to 0.
                                    dFaltas -= iFaltasAc
                                    If dFaltas <= 0 Then dFaltas = 0

                                Else

                                    ' Non-proportional mode sums the already computed day concepts
                                    ' for the period.
                                    dFaltas = mCONCEPTOS("DNOM").Total _
                                                   + mCONCEPTOS("DVAC").Total _
                                                   + mCONCEPTOS("DIASC").Total _
                                                   + mCONCEPTOS("DPEND").Total _
                                                   + mCONCEPTOS("SEPD").Total

                                    ' Example: DNOM 15 and the other concepts 0, plus the
                                    ' PagoConfianza day, gives 16 days.
                                    dFaltas += iFaltasAc
                                End If


                                ' Types 1 and 4 charge a percentage of the integrated daily salary
                                ' per discount day.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' Credits granted on or before the fixed cutoff date take the
                                    ' percentage from the discount table instead of using
                                    ' ValorCredito directly.
                                    If .FechaOtorgamiento <= CDate("30/1/1998") Then
                                        Dim Salario_Minimo_ As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        ' The factor is the integrated salary expressed in
                                        ' multiples of the minimum wage.
                                        Dim factor As Double = .SueldoIntegrado / Salario_Minimo_
                                        ' Picks the table row whose range holds the factor, with
                                        ' the lower bound exclusive and the upper bound inclusive.
                                        ' If no row matches, dFACTOR_DESCUENTO stays 0 and the
                                        ' discount becomes 0.
                                        rRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & factor & " AND Rango_superior >= " & factor)
                                        If rRow.Length > 0 Then
                                            ' ValorCredito values of 20, 25 or 30 pick the
                                            ' matching column of the row. Any other value is used
                                            ' itself as the percentage.
                                            If .ValorCredito = 20 Then
                                                dFACTOR_DESCUENTO = rRow(0).Item("20%")
                                            ElseIf .ValorCredito = 25 Then
                                                dFACTOR_DESCUENTO = rRow(0).Item("25%")
                                            ElseIf .ValorCredito = 30 Then
                                                dFACTOR_DESCUENTO = rRow(0).Item("30%")
                                            Else
                                                dFACTOR_DESCUENTO = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        dFACTOR_DESCUENTO = mTRABAJADOR.ValorCredito
                                    End If

                                    ' Example: factor 20, integrated salary 300 and 15 days give
                                    ' 20 × 300 × 15 / 100 = 900.
                                    mCONCEPTOS("56").Total = dFACTOR_DESCUENTO * (mTRABAJADOR.SueldoIntegrado * dFaltas) / 100

                                    ' dvfs is the same percentage applied over every calendar day
                                    ' of the month.
                                    dvfs = mTRABAJADOR.SueldoIntegrado * iDiasMesPago * (dFACTOR_DESCUENTO / 100)

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Type 2 treats ValorCredito as a monthly fixed amount
                                    ' prorated by calendar day. Example: 3100 / 31 × 15 = 1500.
                                    mCONCEPTOS("56").Total = mTRABAJADOR.ValorCredito / iDiasMesPago * dFaltas

                                    dvfs = mTRABAJADOR.ValorCredito

                                    ' Rescales the monthly amount from a 30-day basis to the
                                    ' calendar days of the month.
                                    dvfs = dvfs / 30 * iDiasMesPago

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then


                                    ' Type 3 counts ValorCredito in daily wage units. The unit is
                                    ' the UMA when Aplica_Uma is "SI" and the minimum wage
                                    ' otherwise.
                                    Dim dSalerioMinimo As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The monthly wage-unit amount is doubled to a bimester and
                                    ' spread over its days. Example: 100 × 10 × 2 / 60 × 15 = 500.
                                    mCONCEPTOS("56").Total = dSalerioMinimo * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * dFaltas

                                    dvfs = dSalerioMinimo * mTRABAJADOR.ValorCredito

                                    dvfs = dvfs / 30 * iDiasMesPago
                                End If

                            End If
                        Else
                            mCONCEPTOS("56").Total = 0
                        End If
                    End With
                End If
            End With


        Catch ex As Exception
            ' Errors are only displayed, so the concept keeps any Total written before the
            ' failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A only ever holds a captured value. When it is not captured, its Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then .Item("56A").Total = .Item("56A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues use a fixed amount, a percentage of pay, or both. When both parameters are
    ''' positive, the percentage result overwrites the fixed amount.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim dTotales As Double

        Try
            With mCONCEPTOS

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1

                Else
                    ' When neither parameter is positive and nothing is captured, Total keeps its
                    ' previous value.
                    If gPARAMS02.CuotaSindicalMonto > 0 Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    If gPARAMS02.CuotaSindicalPorcentaje > 0 Then

                        ' Days paid: valid days plus SEPD, minus absences.
                        dTotales = .Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total

                        ' The percentage parameter is used as a plain multiplier and is not
                        ' divided by 100. Example: 15 days × 200 × 0.02 = 60.
                        .Item("58").Total = dTotales * mTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employee cafeteria charge, taken only from captured values.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Note: aqui emtra el comedor de empleados

        Try
            With mCONCEPTOS

                ' Resetting first means an uncaptured concept always ends at 0.
                .Item("59").Total = 0

                If .Item("59").Capturado Then

                    ' A captured amount in Cap1 wins over Cap2.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a meal count priced at the Alimentos parameter. Example: 10 × 35
                        ' = 350.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Life insurance charge. Union workers (CategoriaFactor "S") pay the union rate, and every
    ''' other category pays the confianza rate.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset so an exception later in the method cannot leave a stale amount.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance. Cap1 is a number of days and Cap2 a direct amount. When the concept is not
    ''' captured, Total is left untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("61").Capturado Then
                        If .Item("61").Cap1 <> 0 Then
                            ' Example: 3 days × daily salary 250 = 750.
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

    ''' <summary>
    ''' Savings-fund loan repayment, taken only from the captured amount.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Other deductions, taken only from the captured amount.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing insurance is charged only to workers who have a nonzero Infonavit discount (concept
    ''' 56) this period, so 56 must be computed before this method runs.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                .Item("66").Total = .Item("66").Cap1
                            Else
                                ' The yearly concept's bimonthly accumulation caps the charge at
                                ' the policy amount. Once the accumulation reaches the policy, the
                                ' charge is 0.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' The last period of the bimester charges whatever
                                        ' remains. Example: policy 15 with 11.25 already
                                        ' accumulated gives 3.75.
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                                    Else
                                        ' Every other period charges an equal share. Example: 15 /
                                        ' 4 periods = 3.75.
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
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

    ''' <summary>
    ''' Deductions for responsibilities, taken only from the captured amount.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Duplicate badge charge, taken only from the captured amount.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replacement charge for the voucher card, taken only from the captured amount.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replacement charge for the payroll card, taken only from the captured amount.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the ISPT attributable to extraordinary payments (08A, 31, 31A) whose Reglamento is
    ''' 86. For each payment, the monthly share is added to a 30-day salary and the extra tax is
    ''' divided by that share, giving a marginal rate. That rate is then applied to the full
    ''' payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dSueldoMensual As Double
        Dim iDiasMes As Integer
        Dim dTIEMPO_EXTRA_MENSUAL As Double
        Dim dSUELDO_MAS_TIEMPO_EXTRA As Double
        ' The tax calculator objects are reused across calls, and ISPT is read right after each
        ' calculation.
        Dim ImpuestosSinTiempoExtra As New CLS_IMPUESTOS
        Dim ImpuestosConTiempoExtra As New CLS_IMPUESTOS
        Dim ImpuestosConTiempoExtra_MENSUAL As New CLS_IMPUESTOS

        Dim dPTU As Double
        Dim dDIFERENCIA_ISPT As Double
        Dim dISPT_X_UNITARIO As Double
        Dim dISPT_PTU As Double
        Dim dISPT_31 As Double
        Dim ImpuestosPorMasPTU As Double
        Dim ImpuestosPorMasPTU_31 As Double


        Try
            With mCONCEPTOS
                iDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' This method uses a 30-day month; 51C uses calendar days instead.
                dSueldoMensual = mTRABAJADOR.SueldoDiario * 30
                dISPT_31 = 0
                ' The base tax on salary alone is calculated before the captured check and is
                ' shared by all three payments.
                dISPT_PTU = 0

                'Calcular ISPT para sueldo mensual
                ImpuestosSinTiempoExtra.CalculoReglamento113_(dSueldoMensual)

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1

                Else
                    If .Item("08A").Reglamento = 86 Then
                        dPTU = .Item("08A").Total
                        ' Monthly share of the payment. Example: 3650 / 365 × 30.4 = 304.
                        dTIEMPO_EXTRA_MENSUAL = dPTU / 365 * 30.4

                        'Calcular ISPT del sueldo mensual incluyendo la PTU
                        dSUELDO_MAS_TIEMPO_EXTRA = dSueldoMensual + dTIEMPO_EXTRA_MENSUAL

                        ImpuestosConTiempoExtra.CalculoReglamento113_(dSUELDO_MAS_TIEMPO_EXTRA)

                        dDIFERENCIA_ISPT = ImpuestosConTiempoExtra.ISPT - ImpuestosSinTiempoExtra.ISPT

                        If dTIEMPO_EXTRA_MENSUAL <> 0 Then
                            ' Example: if tax rises by 30.4 on a share of 304, the rate is 0.1, so
                            ' a PTU of 3650 carries 365 of tax. A zero share gives 0 and avoids
                            ' dividing by zero.
                            dISPT_X_UNITARIO = dDIFERENCIA_ISPT / dTIEMPO_EXTRA_MENSUAL
                            dISPT_PTU = dPTU * dISPT_X_UNITARIO
                        Else
                            dISPT_PTU = 0
                        End If


                    Else
                        dISPT_PTU = 0
                    End If

                    'Calculo Cuando hay PTU y aguinaldo
                    If .Item("31").Reglamento = 86 Then
                        ' Only the taxable part of concept 31 is used: its Total minus the exempt
                        ' EX31.
                        dPTU = .Item("31").Total - .Item("EX31").Total
                        dTIEMPO_EXTRA_MENSUAL = dPTU / 365 * 30.4

                        'Calcular ISPT del sueldo mensual incluyendo la PTU
                        dSUELDO_MAS_TIEMPO_EXTRA = dSueldoMensual + dTIEMPO_EXTRA_MENSUAL

                        ImpuestosConTiempoExtra.CalculoReglamento113_(dSUELDO_MAS_TIEMPO_EXTRA)

                        dDIFERENCIA_ISPT = ImpuestosConTiempoExtra.ISPT - ImpuestosSinTiempoExtra.ISPT

                        If dTIEMPO_EXTRA_MENSUAL <> 0 Then
                            dISPT_X_UNITARIO = dDIFERENCIA_ISPT / dTIEMPO_EXTRA_MENSUAL
                            dISPT_31 = dISPT_31 + (dPTU * dISPT_X_UNITARIO)
                        Else
                            dISPT_31 = dISPT_31 + 0
                        End If
                    Else
                        dISPT_31 = dISPT_31 + 0
                    End If

                    'Calculo Cuando hay PTU y prima vacacional
                    If .Item("31A").Reglamento = 86 Then
                        ' Concept 31A is counted whole, with no exempt part subtracted.
                        dPTU = .Item("31A").Total
                        dTIEMPO_EXTRA_MENSUAL = dPTU / 365 * 30.4

                        'Calcular ISPT del sueldo mensual incluyendo la PTU
                        dSUELDO_MAS_TIEMPO_EXTRA = dSueldoMensual + dTIEMPO_EXTRA_MENSUAL

                        ImpuestosConTiempoExtra.CalculoReglamento113_(dSUELDO_MAS_TIEMPO_EXTRA)

                        dDIFERENCIA_ISPT = ImpuestosConTiempoExtra.ISPT - ImpuestosSinTiempoExtra.ISPT

                        If dTIEMPO_EXTRA_MENSUAL <> 0 Then
                            dISPT_X_UNITARIO = dDIFERENCIA_ISPT / dTIEMPO_EXTRA_MENSUAL
                            dISPT_31 = dISPT_31 + (dPTU * dISPT_X_UNITARIO)
                        Else
                            dISPT_31 = dISPT_31 + 0
                        End If
                    Else
                        dISPT_31 = dISPT_31 + 0
                    End If

                    ' The 31 and 31A results add to the 08A result. A negative sum is clamped to
                    ' 0.
                    .Item("51B").Total = dISPT_31 + dISPT_PTU

                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the effective tax rate of a calendar-month salary to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim dSueldoMensual As Double
        Dim iDiasMes As Integer
        Dim dPorcentajeISPTxSueldoMensual As Double = 0
        Dim dISRxPGR1 As Double
        Dim dPGR1 As Double
        Dim ImpuestosSinTiempoExtra As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    .Total = .Cap1
                Else

                    iDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Example: daily salary 300 in a 30-day month gives 9000. ISPT of 900 gives a
                    ' rate of 0.10, and a PGR3 of 2000 then yields 200.
                    dSueldoMensual = mTRABAJADOR.SueldoDiario * iDiasMes
                    'Calcular ISPT para sueldo mensual
                    ImpuestosSinTiempoExtra.CalculoReglamento113_(dSueldoMensual)
                    dPorcentajeISPTxSueldoMensual = ImpuestosSinTiempoExtra.ISPT / dSueldoMensual

                    ' The value is read from PGR3, even though the variable is named dPGR1.
                    dPGR1 = mCONCEPTOS("PGR3").Total
                    dISRxPGR1 = dPGR1 * dPorcentajeISPTxSueldoMensual
                    .Total = dISRxPGR1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences of type F for the period. It can be overridden by derived
    ''' classes.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim FechaFinalPer As DateTime
                        Dim FechaInicialPer As DateTime

                        Dim iFaltas As Integer = 0

                        ' A captured value wins. Otherwise the count runs only when PagoVigencia
                        ' is "NO", and in any other case Total is left untouched.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Setting "A" counts over the absence cut-off dates. Any other
                                ' setting counts over the period dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialPer = .FechaCorteInicial
                                    FechaFinalPer = .FechaCorteFinal
                                Else
                                    FechaInicialPer = .FechaInicial
                                    FechaFinalPer = .FechaFinal
                                End If

                                ' When the worker's last movement falls inside the range, counting
                                ' starts from that date, so earlier absences are ignored.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialPer And mTRABAJADOR.FechaUltimoMov <= FechaFinalPer Then FechaInicialPer = mTRABAJADOR.FechaUltimoMov

                                Dim sWhereFalta As String = "(cve146='" & mTRABAJADOR.Clave.Trim & _
                                                            "') and (fha194>='" & Format(FechaInicialPer, "dd/MM/yyyy") & _
                                                            "' and fha194<='" & Format(FechaFinalPer, "dd/MM/yyyy") & _
                                                            "') and (tipo ='F')"
                                Dim rFaltas = gdtFALTAS.Select(sWhereFalta)

                                iFaltas = rFaltas.Length

                                ' Payroll type "1" caps the count at 6 days. Example: 8 absences
                                ' are counted as 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iFaltas > 6 Then
                                    iFaltas = 6
                                End If
                                ' The count is written to Cap1 as well as Total.
                                mCONCEPTOS.Item("DIASF").Cap1 = iFaltas
                                mCONCEPTOS.Item("DIASF").Total = iFaltas
                            End If
                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days (type PP) from the absence table. It uses the same date-range
    ''' rules as DIASF but has no PagoVigencia check and no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaFinalPer As DateTime
                        Dim FechaInicialPer As DateTime
                        Dim iPermisoPX As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' Setting "A" counts over the absence cut-off dates. Any other setting
                            ' counts over the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicialPer = .FechaCorteInicial
                                FechaFinalPer = .FechaCorteFinal
                            Else
                                FechaInicialPer = .FechaInicial
                                FechaFinalPer = .FechaFinal
                            End If

                            ' A last-movement date inside the range moves the start of counting to
                            ' that date.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialPer And mTRABAJADOR.FechaUltimoMov <= FechaFinalPer Then FechaInicialPer = mTRABAJADOR.FechaUltimoMov

                            Dim sWherePermisoPX As String = "(cve146='" & mTRABAJADOR.Clave.Trim & _
                                                        "') and (fha194>='" & Format(FechaInicialPer, "dd/MM/yyyy") & _
                                                        "' and fha194<='" & Format(FechaFinalPer, "dd/MM/yyyy") & _
                                                        "') and (tipo ='PP')"
                            Dim rPermisoPX = gdtAUSENTISMOSc.Select(sWherePermisoPX)

                            iPermisoPX = rPermisoPX.Length


                            ' The count is written to both Cap1 and Total, one day per matching
                            ' row.
                            mCONCEPTOS.Item("DPXP").Cap1 = iPermisoPX
                            mCONCEPTOS.Item("DPXP").Total = iPermisoPX
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
