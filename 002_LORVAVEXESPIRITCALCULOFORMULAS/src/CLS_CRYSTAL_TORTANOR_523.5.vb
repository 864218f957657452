' Computes deduction and day-count payroll concepts for one worker and one period, reading and
' writing the Total of entries in the concept collection, which is keyed by concept code. Most
' methods first check whether the concept was captured by hand and, if so, copy a captured value
' into Total. Otherwise they derive Total from the worker, the period, other concepts, the global
' parameters in gPARAMS02 and the global tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Because methods read totals written by other methods (51B, 51C and 56
' among them), they must run after the concepts they read. Each method catches any exception,
' shows its name and the message in a MessageBox, and returns without a value, leaving any totals
' already assigned in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap1 amount wins. Otherwise the pension is computed from PERC, the combined tax,
    ''' 51A, 52 and NOGR, so those concepts and 51, 51B and 51C must already hold this period's
    ''' totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("55").Capturado Then
                            .Item("55").Total = .Item("55").Cap1
                        Else
                            ' The tax handed to the pension calculation adds ordinary tax 51 to
                            ' the extra taxes that d_51x_REGLAMENTO_86_PTU_ writes into 51B and
                            ' d_51xx_REGLAMENTO_79_ writes into 51C.
                            Dim ImpuestoTotal As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' The six literal zeros fill positional arguments of the shared
                            ' calculation, and its result replaces Total outright.
                            .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, ImpuestoTotal, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 56 from the worker's credit type. It uses a percentage of the integrated daily
    ''' wage, a fixed amount spread over the bimester days, or a multiple of a daily base. Each is
    ''' scaled by fCuantos, the number of days charged in this period.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ValorInfonavit As Double = 0
            Dim AusenciasPeriodo As Integer

            With mPERIODO
                With mANUALES
                    ' Category C always uses 30 days; any other category uses the length of the
                    ' month in which the period starts, so a period starting in February 2024
                    ' gives 29.
                    Dim DiasBimestre As Double = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    Dim fCuantos As Double
                    Dim SueldoInfonavit As Double
                    Dim MENSUAL As Double
                    Dim UMA As Double
                    Dim PorcentajeSobreSalarios As Double

                    If gPARAMS02.PagoConfianza Then
                        fCuantos = 15
                    Else
                        fCuantos = 16
                    End If

                    If gPARAMS02.PagoSindical Then
                        fCuantos = 16
                    Else
                        fCuantos = 15
                    End If

                    With mCONCEPTOS
                        With .Item("56")
                            If .Capturado Then
                                .Total = .Cap1
                            Else
                                'revisar reglamento para tipos de movimientos 
                                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                    ' Only these four credit types produce a total. Any other
                                    ' type, with a movement type other than 1, leaves Total as it
                                    ' was.
                                    If mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Porcentaje Or mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Peso Or mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.porcDeduccion Or mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Propor Then

                                        ' Proportional credits charge the configured calculation
                                        ' days less absence and disability records since the
                                        ' credit started. Non-proportional credits charge the
                                        ' period's paid-day concepts instead.
                                        If mTRABAJADOR.InfonavitProporcional = True Then
                                            fCuantos = mTRABAJADOR.DiasCalculoInfonavit
                                            Dim Ausencias As Integer
                                            Dim Condiciones As String
                                            Dim RowsAusencias() As DataRow
                                            ' The filter compares dd/MM/yyyy strings and selects
                                            ' faltas of types F, O, P, R or S from the credit
                                            ' start date through the period end. Each matching row
                                            ' counts as one absence.
                                            Condiciones = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                            RowsAusencias = gdtFALTAS.Select(Condiciones)
                                            Ausencias = RowsAusencias.Length

                                            Condiciones = "(CLAVE_TRABAJADOR='" & (mTRABAJADOR.Clave.Trim) & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                            RowsAusencias = gdtINCAPACIDADES.Select(Condiciones)
                                            Ausencias += RowsAusencias.Length

                                            ' For example, 15 calculation days with 2 faltas and 1
                                            ' disability record give 12 days. A result of zero or
                                            ' below is floored at 0, so the deduction cannot go
                                            ' negative.
                                            fCuantos = fCuantos - Ausencias
                                            If fCuantos <= 0 Then
                                                fCuantos = 0
                                            End If
                                        Else
                                            ' Charged days are the sum of DNOM, DVAC, DIASC, DPEND
                                            ' and SEPD, which must already be computed for this
                                            ' period.
                                            fCuantos = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                            fCuantos = fCuantos + AusenciasPeriodo
                                        End If

                                        If mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Porcentaje Or mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Propor Then
                                            'New logic is: Only can use % in a dates before 30 january of 1998
                                            'ELSE: USE VSM

                                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                                ' The wage is turned into multiples of the daily UMA
                                                ' or of the minimum wage, depending on the concept's
                                                ' AplicaUma flag. For example, SueldoIntegrado 600
                                                ' over a base of 100 gives 6.
                                                PorcentajeSobreSalarios = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                SueldoInfonavit = mTRABAJADOR.SueldoIntegrado / PorcentajeSobreSalarios
                                                'BUSCA LOS RANGOS 
                                                Dim nRowsPorcentaje() As DataRow
                                                ' A wage of 6 matches the row whose lower bound is
                                                ' below 6 and whose upper bound is at least 6. If no
                                                ' row matches, ValorInfonavit stays 0 and the
                                                ' deduction becomes 0.
                                                nRowsPorcentaje = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SueldoInfonavit & " AND Rango_superior >= " & SueldoInfonavit)
                                                If nRowsPorcentaje.Length > 0 Then
                                                    ' Credit values of exactly 20, 25 or 30 select the
                                                    ' matching percentage column of the row. Any other
                                                    ' value is used directly as the percentage.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        ValorInfonavit = nRowsPorcentaje(0).Item("20%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        ValorInfonavit = nRowsPorcentaje(0).Item("25%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        ValorInfonavit = nRowsPorcentaje(0).Item("30%")
                                                    Else
                                                        ValorInfonavit = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If
                                            Else
                                                'POR DEFAULT POR ESQUEMA %, NO EXISTE LA REFERENCIA
                                                ' O ES MAYOR AL 30/1/1998, SE USARA EL CAMPO CORRECTO
                                                ValorInfonavit = mTRABAJADOR.ValorCredito
                                            End If

                                            ' With a 20 percent value, SueldoIntegrado 500 and 15
                                            ' days, Total is 20 × 500 × 15 / 100 = 1500.
                                            .Total = ValorInfonavit * (mTRABAJADOR.SueldoIntegrado * fCuantos) / 100

                                            MENSUAL = mTRABAJADOR.SueldoIntegrado * DiasBimestre * (ValorInfonavit / 100)

                                        ElseIf mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.Peso Then
                                            ' ValorCredito is treated as the amount for
                                            ' DiasBimestre days. For example, 3000 over 30 days
                                            ' with 15 charged days gives 1500.
                                            .Total = (((mTRABAJADOR.ValorCredito / DiasBimestre)) * fCuantos)
                                            MENSUAL = mTRABAJADOR.ValorCredito
                                            MENSUAL = (MENSUAL / 30) * DiasBimestre

                                        ElseIf mTRABAJADOR.TipoCredito = TipoCredDescInfonavit.porcDeduccion Then
                                            ' A positive FactorSubcidio replaces the UMA or
                                            ' minimum wage as the daily base. For example, a
                                            ' factor of 100 with ValorCredito 3, Dias_Bim 60 and
                                            ' 15 days gives 100 × 3 × 2 / 60 × 15 = 150.
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim porcDesc As Double = gPARAMS02.FactorSubcidio
                                                .Total = porcDesc * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * fCuantos
                                            Else
                                                UMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                .Total = UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * fCuantos
                                                MENSUAL = UMA * mTRABAJADOR.ValorCredito
                                                MENSUAL = (MENSUAL / 30) * DiasBimestre
                                            End If

                                        End If
                                    End If
                                Else
                                    ' Movement type 1 zeroes the deduction whatever the credit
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

    ''' <summary>
    ''' Only a hand capture sets 56A; otherwise Total keeps whatever value it already had.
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

    ''' <summary>
    ''' A fixed union fee is applied first, then a percentage fee overrides it when configured. A
    ''' captured Cap1 overrides both.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS.Item("58")
                            If .Capturado Then
                                .Total = .Cap1
                            Else
                                ' If both the fixed amount and the percentage are zero or below,
                                ' Total is left untouched.
                                If gPARAMS02.CuotaSindicalMonto > 0 Then
                                    .Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' The percentage applies to days in force plus SEPD minus
                                ' absences. For example, 15 + 0 − 2 = 13 days at a daily wage of
                                ' 400 with 0.01 gives 52.
                                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                                    Dim DiasActivo As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DAUS").Total
                                    .Total = DiasActivo * mTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                                End If

                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Total is reset first, so a worker whose type is not listed, or a capture
                    ' with both values zero, ends at 0.
                    .Item("59").Total = 0
                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ' Cap2 is a count of meals charged at the Alimentos price, so 10 meals at
                        ' 35 give 350. Cap1 takes precedence when both are set.
                        ElseIf .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' Only an exact match on one of the listed codes counts. These
                        ' worker types are charged the sum of concepts 40 and 41, which must
                        ' already be calculated.
                        If InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance is a fixed parameter amount chosen by category, unless a Cap1 amount was
    ''' captured.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        ' The comparison is exact and untrimmed. Any category other than "S",
                        ' including a padded one, gets the confidentiality amount.
                        If mTRABAJADOR.CategoriaFactor = "S" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, Total of 61 is left untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado Then
                        If .Item("61").Cap1 <> 0 Then
                            ' Cap1 is a number of days of daily wage, so 5 days at 400 give 2000.
                            ' Cap2 is a direct amount used only when Cap1 is zero.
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
    ''' The savings loan deduction comes only from the captured Cap1.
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

    ''' <summary>
    ''' Other deductions exist only when captured; otherwise the previous Total stays.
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

    ''' <summary>
    ''' Spreads the yearly housing insurance policy over the periods of each bimester, but only for
    ''' workers with a nonzero credit deduction 56, which must already be computed.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            If .Item("56").Total <> 0 Then
                                If .Item("66").Capturado Then
                                    .Item("66").Total = .Item("66").Cap1
                                Else
                                    ' Charging stops once the bimester accumulation in the annual
                                    ' concepts reaches the policy amount; from then on Total is 0.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            ' The last period of the bimester charges whatever
                                            ' remains. For example, a policy of 120 with 90
                                            ' accumulated gives 30.
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            ' Other periods charge an equal share. For example, a
                                            ' policy of 120 over 4 periods gives 30.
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
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Responsibilities are charged only from the captured Cap1.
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

    ''' <summary>
    ''' Badge duplicates are charged only when captured.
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

    ''' <summary>
    ''' Voucher card replacement comes only from the captured Cap1.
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

    ''' <summary>
    ''' Payroll card replacement comes only from the captured Cap1.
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

    ''' <summary>
    ''' Computes extra tax 51B on concepts 08A, 31 and 31A flagged with Reglamento 86. Each amount
    ''' is spread into a monthly share, the marginal tax that share adds on top of the monthly
    ''' salary is found, and that marginal rate is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary here always uses 30 days, unlike d_51xx_REGLAMENTO_79_, which
                ' uses the real month length.
                Dim Sueldo As Double = mTRABAJADOR.SueldoDiario * 30
                Dim ImpuestoReglamento31 As Double = 0
                Dim ImpuestoReglamentoPTU As Double = 0
                Dim BaseTotal As Double
                Dim BaseExtra As Double
                Dim BaseTotalMensual As Double
                Dim ImpuestoExtra As Double
                Dim ImpuestoExtraUnidad As Double
                Dim Impuesto0 As New CLS_IMPUESTOS
                Dim Impuesto1 As New CLS_IMPUESTOS
                Dim Impuesto2 As New CLS_IMPUESTOS

                ' Impuesto0 holds the tax on salary alone, and every marginal difference below is
                ' measured against it.
                Impuesto0.CalculoReglamento113SinSubsEmp_(Sueldo)

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        BaseExtra = .Item("08A").Total
                        ' The annual amount is prorated to one month. For example, 3650 / 365 ×
                        ' 30.4 = 304 is added to the salary.
                        BaseTotal = BaseExtra / 365 * 30.4
                        BaseTotalMensual = Sueldo + BaseTotal

                        Impuesto1.CalculoReglamento113SinSubsEmp_(BaseTotalMensual)
                        ' The tax increase caused by the prorated share. If it were 30.4 on a
                        ' share of 304, the rate would be 0.1, and 3650 would carry 365 of tax.
                        ImpuestoExtra = Impuesto1.ISPT - Impuesto0.ISPT
                        If BaseTotal <> 0 Then
                            ' The zero check avoids dividing by a zero prorated base when the
                            ' concept total is 0.
                            ImpuestoExtraUnidad = ImpuestoExtra / BaseTotal
                            ImpuestoReglamentoPTU = BaseExtra * ImpuestoExtraUnidad
                        Else
                            ImpuestoReglamentoPTU = 0
                        End If
                    Else
                        ImpuestoReglamentoPTU = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' Only the taxable part of 31 counts, so its exempt part EX31 is
                        ' subtracted first.
                        BaseExtra = .Item("31").Total - .Item("EX31").Total
                        BaseTotal = BaseExtra / 365 * 30.4
                        BaseTotalMensual = Sueldo + BaseTotal

                        Impuesto1.CalculoReglamento113SinSubsEmp_(BaseTotalMensual)
                        ImpuestoExtra = Impuesto1.ISPT - Impuesto0.ISPT
                        If BaseTotal <> 0 Then
                            ImpuestoExtraUnidad = ImpuestoExtra / BaseTotal
                            ' The results for 31 and 31A accumulate into one figure, kept apart
                            ' from the 08A result until they are summed.
                            ImpuestoReglamento31 += BaseExtra * ImpuestoExtraUnidad
                        Else
                            ImpuestoReglamento31 += 0
                        End If
                    Else
                        ImpuestoReglamento31 += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        BaseExtra = .Item("31A").Total
                        BaseTotal = BaseExtra / 365 * 30.4
                        BaseTotalMensual = Sueldo + BaseTotal

                        Impuesto1.CalculoReglamento113SinSubsEmp_(BaseTotalMensual)
                        ImpuestoExtra = Impuesto1.ISPT - Impuesto0.ISPT
                        If BaseTotal <> 0 Then
                            ImpuestoExtraUnidad = ImpuestoExtra / BaseTotal
                            ImpuestoReglamento31 += BaseExtra * ImpuestoExtraUnidad
                        Else
                            ImpuestoReglamento31 += 0
                        End If
                    Else
                        ImpuestoReglamento31 += 0
                    End If

                    ' A negative marginal tax would give a negative sum, which is floored at 0
                    ' below.
                    .Item("51B").Total = ImpuestoReglamento31 + ImpuestoReglamentoPTU

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes extra tax 51C on the daily amount PGR3 at the worker's average monthly tax rate. A
    ''' negative result is moved into concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("51C")
                Dim DiasMes As Integer
                Dim Sueldo As Double
                Dim ImpuestoUnidad As Double = 0
                Dim Base As Double
                Dim ImpuestoReglamento As Double
                Dim Impuesto1 As New CLS_IMPUESTOS

                If .Capturado Then
                    ' The first nonzero value among Cap1, Cap2 and Cap3 is used.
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
                    DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The monthly salary uses the real length of the month in which the period
                    ' starts, for example 31 days for a period starting in March.
                    Sueldo = mTRABAJADOR.SueldoDiario * DiasMes

                    Impuesto1.CalculoReglamento113SinSubsEmp_(Sueldo)
                    ' Average rate as tax over salary. For example, a tax of 1000 on 20000 gives
                    ' 0.05.
                    ImpuestoUnidad = Impuesto1.ISPT / Sueldo

                    Base = mCONCEPTOS.Item("PGR3").Total 'está diario, y el sistema no cambio el total 
                    ' With that rate, a PGR3 of 200 gives 10.
                    ImpuestoReglamento = Base * ImpuestoUnidad

                    ' A negative result is stored as its absolute value in 800, and 51C is left at
                    ' zero.
                    If ImpuestoReglamento < 0 Then
                        mCONCEPTOS.Item("800").Total = ImpuestoReglamento * -1
                        .Total = 0
                    Else
                        .Total = ImpuestoReglamento
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo days change only when captured.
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

    ''' <summary>
    ''' Profit-sharing days change only when captured.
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

#Region "TEST DIAS DE AUSENTISMO"

    ''' <summary>
    ''' Counts unjustified absences (type F) in the period window. The function is Overridable, so
    ''' derived classes may replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasFalta As Integer = 0

                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            ' Only when PagoVigencia is "NO"; in any other case a non-captured
                            ' DIASF keeps its previous Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'se requierem las 3 variables 
                                Dim Condiciones As String

                                Dim FechaInicial, FechaFinal As Date

                                ' Parameter "A" counts within the period's cut-off dates. Any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If

                                ' A last movement inside the window moves its start to that date,
                                ' so absences before a hire or re-entry are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Each F row in the date range counts as one day.
                                Condiciones = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                                Dim RowsFaltas() As DataRow = gdtFALTAS.Select(Condiciones)

                                DiasFalta = RowsFaltas.Length
                                ' Payroll type "1" is capped at 6 days, so 8 recorded faltas count
                                ' as 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                                    DiasFalta = 6
                                End If

                                ' Cap1 is also written, so after this runs Cap1 mirrors the
                                ' computed count even though the concept was not captured.
                                .Item("DIASF").Cap1 = DiasFalta
                                .Item("DIASF").Total = DiasFalta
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
