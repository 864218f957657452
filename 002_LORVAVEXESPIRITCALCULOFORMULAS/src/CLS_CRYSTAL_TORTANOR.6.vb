' Payroll deduction formulas for one partial class. Each method takes a worker, a period and a
' concept collection, and writes the Total of one concept, reading other concepts' Totals plus the
' shared gPARAMS02 settings and the global tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Most methods start with the same rule: a captured concept (Capturado)
' takes its entered value, and only otherwise is a value derived. Call order matters, because
' several results feed others: 51, 51B and 51C feed 55, concept 56 decides 66, and 40 and 41 feed
' 59. Each method catches its own exception and shows it in a message box, so a failure leaves
' that concept's Total as it stood and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 55 is the captured Cap1, or else the value returned by
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia from the company, worker, payroll type and period
    ''' keys and several concept Totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            T = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS.Item("55").Capturado Then
                CONCEPTOS.Item("55").Total = CONCEPTOS.Item("55").Cap1
            Else
                ' Adds the tax concepts 51, 51B and 51C into one amount, so
                ' d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_ must already have set 51B and
                ' 51C for this worker.
                Dim mPERCEPCIONES = CONCEPTOS.Item("51").Total + CONCEPTOS.Item("51B").Total + CONCEPTOS.Item("51C").Total

                ' The kardex data is loaded on the worker object just before the calculation is
                ' requested.
                mTRABAJADOR.LoadKardexBasico()

                ' Passes the PERC perceptions, the summed taxes, 51A, 52 and NOGR, with six fixed
                ' zero arguments between 52 and NOGR.
                CONCEPTOS.Item("55").Total = _
                CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, _
                                          mTRABAJADOR.Clave, _
                                          PERIODO.TipoNomina, _
                                          PERIODO.Clave, _
                                          CONCEPTOS.Item("PERC").Total, _
                                          mPERCEPCIONES, _
                                          CONCEPTOS.Item("51A").Total, _
                                          CONCEPTOS.Item("52").Total, _
                                          0, 0, 0, 0, 0, 0, _
                                          CONCEPTOS.Item("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56 is the captured Cap1, or is derived from the worker's credit type (1 to 4) and a
    ''' count of days. Credit types outside 1 to 4, when not captured, leave the Total as it came
    ''' in.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMontoFicha As Double = 0
            Dim mVSM As Double
            Dim UMA As Double

            Dim mTIEMPO As Double
            Dim mDIAS_DESCON As Double

            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc

            Dim mCONCEPTO As CLS_CONCEPTO

            Dim dr() As DataRow
            Dim mPorcentajeCredito As Double = 0
            Dim Filtro As String
            Dim dt() As DataRow
            Dim mFALTAS As Integer
            Dim mFALTA_INJUSTIFICADA As Integer

            PERIODO = mPERIODO
            ANUALES = mANUALES
            T = mTRABAJADOR
            ' Days in the month: 30 for category factor "C", else the real length of the month the
            ' period starts in, so a period starting in a leap-year February gives 29.
            mVSM = IIf(T.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month))

            If gPARAMS02.PagoConfianza Then
                mTIEMPO = 15
            Else
                mTIEMPO = 16
            End If
            ' This second test sets the final day count: 16 when PagoSindical is set, else 15,
            ' whatever the PagoConfianza test chose just before. The proportional and day-sum
            ' branches below replace it anyway.
            If gPARAMS02.PagoSindical Then
                mTIEMPO = 16
            Else
                mTIEMPO = 15
            End If

            mCONCEPTO = mCONCEPTOS.Item("56")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            Else
                ' A movement type of 1 zeroes the deduction and leaves at once, before any credit
                ' type is checked.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mCONCEPTO.Total = 0
                    Exit Function
                End If

                If mTRABAJADOR.TipoCredito = 1 Or _
                   mTRABAJADOR.TipoCredito = 2 Or _
                   mTRABAJADOR.TipoCredito = 3 Or _
                   mTRABAJADOR.TipoCredito = 4 Then

                    ' Proportional credits start from the worker's DiasCalculoInfonavit and
                    ' subtract each absence (types F, O, P, R, S) and each incapacity (I, M, T)
                    ' found from the credit start date to the period end. For example, 16 days
                    ' with 3 absences and 2 incapacities leave 11. The result is floored at 0.
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        mTIEMPO = mTRABAJADOR.DiasCalculoInfonavit
                        ' The filter compares dates as dd/MM/yyyy text, and the worker key is
                        ' trimmed so that it matches.
                        Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        dt = gdtFALTAS.Select(Filtro)
                        mFALTAS = dt.Length

                        Filtro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        dt = gdtINCAPACIDADES.Select(Filtro)
                        mFALTAS += dt.Length

                        mTIEMPO = mTIEMPO - mFALTAS
                        If mTIEMPO <= 0 Then
                            mTIEMPO = 0
                        End If
                    Else
                        ' Non-proportional credits use the period's paid days: the sum of the
                        ' DNOM, DVAC, DIASC, DPEND and SEPD concept Totals.
                        mTIEMPO = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                        mTIEMPO += mFALTA_INJUSTIFICADA
                    End If

                    ' Types 1 and 4 are percentage credits. The deduction is that percentage of
                    ' the integrated daily salary times the days.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Credits granted on or before the literal date look their percentage up
                        ' in the discount table. Later credits use ValorCredito as the percentage
                        ' directly.
                        If T.FechaOtorgamiento <= "30/1/1998" Then
                            ' The divisor is the daily UMA when concept 56 has AplicaUma "SI",
                            ' otherwise the minimum wage.
                            UMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The salary expressed in multiples of the divisor picks the table
                            ' row. For example, 500 / 100 = 5 selects the row with Rango_inferior
                            ' < 5 and Rango_superior >= 5.
                            Dim RefSalInfonavit = (T.SueldoIntegrado / UMA)
                            dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & RefSalInfonavit & " AND Rango_superior >= " & RefSalInfonavit)
                            ' A ValorCredito of 20, 25 or 30 reads that percentage column, and any
                            ' other value is used as the percentage itself. When no row matches,
                            ' the percentage stays 0 and so does the deduction.
                            If dr.Length > 0 Then
                                If T.ValorCredito = 20 Then
                                    mPorcentajeCredito = dr(0)("20%")
                                ElseIf T.ValorCredito = 25 Then
                                    mPorcentajeCredito = dr(0)("25%")
                                ElseIf T.ValorCredito = 30 Then
                                    mPorcentajeCredito = dr(0)("30%")
                                Else
                                    mPorcentajeCredito = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            mPorcentajeCredito = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: 25% of (400 integrated salary × 15 days) / 100 gives 1500.
                        mCONCEPTO.Total = ((mPorcentajeCredito * (mTRABAJADOR.SueldoIntegrado * mTIEMPO)) / 100)
                        mMontoFicha = ((mTRABAJADOR.SueldoIntegrado * mVSM) * (mPorcentajeCredito / 100))

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 spreads ValorCredito over the month's days. For example, 3000 /
                        ' 30 × 15 days gives 1500.
                        mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / mVSM) * mTIEMPO
                        mMontoFicha = mTRABAJADOR.ValorCredito
                        mMontoFicha = (mMontoFicha / 30) * mVSM
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        '###############CALCULO POR PORCENTAJE DE SUBSIDIO#######################
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim mFactor As Double = gPARAMS02.FactorSubcidio
                            ' Type 3 with a positive subsidy factor: factor × ValorCredito × 2
                            ' spread over the bimester days, times the days. For example, 100 × 10
                            ' × 2 / 61 × 15 is about 491.80.
                            mCONCEPTO.Total = (((mFactor * mTRABAJADOR.ValorCredito * 2) / PERIODO.Dias_Bim) * mTIEMPO)

                            '###############CALCULO POR PORCENTAJE DE SUBSIDIO#######################
                        Else
                            ' Without a subsidy factor the same formula uses the UMA or the
                            ' minimum wage in place of the factor, chosen as in the type 1 and 4
                            ' branch.
                            UMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCONCEPTO.Total = (((UMA * mTRABAJADOR.ValorCredito * 2) / PERIODO.Dias_Bim) * mTIEMPO)
                            mMontoFicha = (UMA * mTRABAJADOR.ValorCredito)
                            mMontoFicha = (mMontoFicha / 30) * mVSM
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' On an error the concept keeps whatever Total was set before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56A is only ever set from its captured Cap1. When not captured, its Total is left
    ''' untouched.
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
    ''' Concept 58 is the captured Cap1, or a fixed amount, or a percentage of the salary for the
    ''' days present.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim T As CLS_TRABAJADORc
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            T = mTRABAJADOR
            ANUALES = mANUALES

            If CONCEPTOS.Item("58").Capturado Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                ' The fixed amount is applied first, so when both parameters are positive the
                ' percentage below overwrites it. When neither is positive, the Total is left as
                ' it came in.
                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    ' Days present are DVIG + SEPD − DAUS, and the parameter is applied as a plain
                    ' factor, not divided by 100. For example, (15 + 0 − 2) × 300 × 0.01 gives 39.
                    Dim mDIAS = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("SEPD").Total - CONCEPTOS.Item("DAUS").Total
                    CONCEPTOS.Item("58").Total = mDIAS * T.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 59 is the captured amount, or a count times the Alimentos parameter, or for listed
    ''' worker types the sum of concepts 40 and 41.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO


            CONCEPTOS = mCONCEPTOS
            T = mTRABAJADOR
            PERIODO = mPERIODO

            ' Starts at 0, so a worker who is neither captured nor of a listed type ends with
            ' nothing deducted.
            CONCEPTOS.Item("59").Total = 0
            If CONCEPTOS.Item("59").Capturado Then
                ' Cap1 is taken as an amount. Otherwise Cap2 is a count priced at Alimentos, so 5
                ' × 40 gives 200.
                If CONCEPTOS.Item("59").Cap1 <> 0 Then
                    CONCEPTOS.Item("59").Total = CONCEPTOS.Item("59").Cap1
                ElseIf CONCEPTOS.Item("59").Cap2 <> 0 Then
                    CONCEPTOS.Item("59").Total = CONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    CONCEPTOS.Item("59").Total = 0
                End If
            Else
                ' Only a type equal to one of the listed types matches. An empty type or a piece
                ' of a type does not match.
                If InStr(",CAR,CES,CJM,", "," & T.TipoTrabajador.Trim & ",") Then
                    ' Reads 40 and 41, so those concepts must be computed before this one.
                    CONCEPTOS.Item("59").Total = CONCEPTOS.Item("40").Total + CONCEPTOS.Item("41").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is the captured Cap1, or else one of two fixed parameter amounts chosen by the
    ''' worker's category factor.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            T = mTRABAJADOR
            CONCEPTOS.Item("60A").Total = 0.0
            If CONCEPTOS.Item("60A").Capturado Then
                CONCEPTOS.Item("60A").Total = CONCEPTOS.Item("60A").Cap1
            Else
                ' The category is compared untrimmed here, so only the exact text "S" takes the
                ' first amount.
                If T.CategoriaFactor = "S" Then
                    CONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    CONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 61 is set only when captured. When not captured, the Total is left as it came in.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc

            T = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("61").Capturado Then
                ' A non-zero Cap1 is a number of days paid at SueldoDiario, so 3 × 300 gives 900.
                ' Otherwise a non-zero Cap2 is used as the amount itself.
                If CONCEPTOS.Item("61").Cap1 <> 0 Then
                    CONCEPTOS.Item("61").Total = T.SueldoDiario * CONCEPTOS.Item("61").Cap1
                ElseIf CONCEPTOS.Item("61").Cap2 <> 0 Then
                    CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap2
                Else
                    CONCEPTOS.Item("61").Total = 0
                End If
            Else : End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 63 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 65 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 66 spreads a bimonthly policy amount over the periods of the bimester, and only
    ''' while concept 56 has a deduction.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Depends on concept 56 already being computed. A zero 56 zeroes 66 even when 66 was
            ' captured.
            If CONCEPTOS.Item("56").Total = 0 Then
                CONCEPTOS.Item("66").Total = 0
                Exit Function
            End If
            If CONCEPTOS.Item("66").Capturado Then
                CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
            Else

                ' While the bimester's accumulated charge is below the policy, each period charges
                ' an equal share, and the last period of the bimester charges whatever remains.
                ' For example, a policy of 300 over 4 periods charges 75 each time; at the
                ' bimester end, with 225 accumulated, it charges 75. Once the policy is reached,
                ' it charges 0.
                If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    If PERIODO.IsBimestreFin Then
                        CONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - (ANUALES.Item("66").AcumuladoBimestral)
                    Else
                        CONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit / PERIODO.PeriodosBimestre)
                    End If
                Else
                    CONCEPTOS.Item("66").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 68 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 84 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 85 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 86 takes its captured Cap1 only, and is otherwise left unchanged.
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
    ''' Concept 51B is the tax on concepts 08A, 31 and 31A when they fall under regulation 86. The
    ''' method finds the extra monthly tax that a monthly share of each amount adds on top of the
    ''' salary, turns that into a rate per unit, and applies the rate to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mDiasMes As Integer
            Dim mSueldoMensual As Double
            Dim mPTUAnual As Double
            Dim mPTUProporcional As Double
            Dim mSueldoMensualMasPTUProporcional As Double
            Dim cIMPS86_Mensual As New CLS_IMPUESTOS
            Dim cIMPS86_MensualPTU As New CLS_IMPUESTOS
            Dim cIMPS86_PTUProporcional As New CLS_IMPUESTOS
            Dim mISPTDiferenciaPTUProporcional As Double
            Dim mISPTUnitarioPTU As Double
            Dim mISPT31 As Double
            Dim mISPT_31_31A As Double
            Dim mISPTPTU As Double
            Dim mExento31 As Double

            CONCEPTOS = mCONCEPTOS
            mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary here is always 30 days of SueldoDiario, whatever the month's
            ' length.
            mSueldoMensual = mTRABAJADOR.SueldoDiario * 30
            mISPT31 = 0.0
            mISPTPTU = 0.0
            ' Tax on the salary alone, which is the base each difference below is measured from.
            Call cIMPS86_Mensual.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

            If CONCEPTOS.Item("51B").Capturado Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
            Else

                ' Each source concept counts only when its Reglamento is 86; otherwise it adds 0.
                If CONCEPTOS.Item("08A").Reglamento = 86 Then
                    mPTUAnual = CONCEPTOS.Item("08A").Total
                    mPTUProporcional = (mPTUAnual / 365) * 30.4        'Calculo de proporcional de PTU mensual (365 proporcionado Excel Vacaciones)
                    mSueldoMensualMasPTUProporcional = mSueldoMensual + mPTUProporcional '(20000 + 2241.1 = 22241.1)
                    Call cIMPS86_MensualPTU.CalculoReglamento113SinSubsEmp_(mSueldoMensualMasPTUProporcional)
                    mISPTDiferenciaPTUProporcional = (cIMPS86_MensualPTU.ISPT - cIMPS86_Mensual.ISPT) '(1217.32 - 1073.31 = 144.01)
                    If mPTUProporcional <> 0 Then
                        mISPTUnitarioPTU = mISPTDiferenciaPTUProporcional / mPTUProporcional  '(144.01/2241.1 = 0.064256095)
                        mISPTPTU = (mPTUAnual * mISPTUnitarioPTU)        '(2000 * 0.064256095 = 128.5121897)
                    Else
                        mISPTPTU = 0.0
                    End If
                Else
                    mISPTPTU = 0.0
                End If


                If CONCEPTOS.Item("31").Reglamento = 86 Then
                    ' For concept 31, only the part above its exempt amount (EX31) is taxed.
                    mPTUAnual = CONCEPTOS.Item("31").Total - CONCEPTOS.Item("EX31").Total
                    mPTUProporcional = (mPTUAnual / 365) * 30.4        'Calculo de proporcional de PTU mensual (365 proporcionado Excel Vacaciones)
                    mSueldoMensualMasPTUProporcional = mSueldoMensual + mPTUProporcional '(20000 + 2241.1 = 22241.1)
                    ' The same tax object is reused for each source concept, so its ISPT is read
                    ' right after each calculation, before the next call replaces it.
                    Call cIMPS86_MensualPTU.CalculoReglamento113SinSubsEmp_(mSueldoMensualMasPTUProporcional)
                    mISPTDiferenciaPTUProporcional = (cIMPS86_MensualPTU.ISPT - cIMPS86_Mensual.ISPT) '(1217.32 - 1073.31 = 144.01)
                    ' A zero monthly share would make the rate a division by zero, so that case
                    ' adds no tax.
                    If mPTUProporcional <> 0 Then
                        mISPTUnitarioPTU = mISPTDiferenciaPTUProporcional / mPTUProporcional  '(144.01/2241.1 = 0.064256095)
                        mISPT31 += (mPTUAnual * mISPTUnitarioPTU)        '(2000 * 0.064256095 = 128.5121897)
                    Else
                        mISPT31 += 0.0
                    End If
                Else
                    mISPT31 += 0.0
                End If


                If CONCEPTOS.Item("31A").Reglamento = 86 Then
                    mPTUAnual = CONCEPTOS.Item("31A").Total
                    mPTUProporcional = (mPTUAnual / 365) * 30.4        'Calculo de proporcional de PTU mensual (365 proporcionado Excel Vacaciones)
                    mSueldoMensualMasPTUProporcional = mSueldoMensual + mPTUProporcional '(20000 + 2241.1 = 22241.1)
                    Call cIMPS86_MensualPTU.CalculoReglamento113SinSubsEmp_(mSueldoMensualMasPTUProporcional)
                    mISPTDiferenciaPTUProporcional = (cIMPS86_MensualPTU.ISPT - cIMPS86_Mensual.ISPT) '(1217.32 - 1073.31 = 144.01)
                    If mPTUProporcional <> 0 Then
                        mISPTUnitarioPTU = mISPTDiferenciaPTUProporcional / mPTUProporcional  '(144.01/2241.1 = 0.064256095)
                        mISPT31 += (mPTUAnual * mISPTUnitarioPTU)        '(2000 * 0.064256095 = 128.5121897)
                    Else
                        mISPT31 += 0.0
                    End If
                Else
                    mISPT31 += 0.0
                End If

                ' The tax from 31 and 31A plus the tax from 08A, with a negative sum clipped to 0.
                CONCEPTOS.Item("51B").Total = (mISPT31 + mISPTPTU)
                If CONCEPTOS.Item("51B").Total < 0 Then CONCEPTOS.Item("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 51C is the first non-zero captured value among Cap1, Cap2 and Cap3, or else PGR3
    ''' taxed at the effective monthly tax rate of the worker's salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("51C")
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
                    '   CALCULA EL PORCENTAJE DEL ISPT INTEGRADO QUE SE DEBE PAGAR POR SER VACACIONES
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Unlike the regulation 86 method, the monthly salary here uses the real
                    ' number of days in the period's starting month.
                    Dim SueldoMensual As Double = (mTRABAJADOR.SueldoDiario * DiasMes)
                    Dim cIMPS79 As New CLS_IMPUESTOS

                    cIMPS79.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                    ' This is the effective rate. For example, a 300 daily salary over 31 days is
                    ' 9300; a tax of 930 gives 10%, and a PGR3 of 2000 then gives 200. A zero
                    ' SueldoDiario gives a rate of 0.
                    Dim PorcentajeImpuesto As Double = If(SueldoMensual <> 0, cIMPS79.ISPT / SueldoMensual, 0.0)

                    '   AGREGO EL CALCULO A LA PERCEPCION 51C DE ACUERDO AL TOTAL DE LA ROTACION DE PERSONAL.
                    Dim PercepcionBase As Double = mCONCEPTOS.Item("PGR3").Total
                    Dim TotalImpuesto As Double = PercepcionBase * PorcentajeImpuesto
                    ' A negative tax is moved to concept 800 as a positive amount and 51C is set
                    ' to 0. Concept 800 is written only in that case.
                    If TotalImpuesto < 0 Then
                        mCONCEPTOS.Item("800").Total = (TotalImpuesto * -1)
                        .Total = 0
                    Else
                        .Total = TotalImpuesto
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days for concept DAGU come only from the captured Cap1. When not captured, the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            T = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DAGU").Capturado Then
                CONCEPTOS.Item("DAGU").Total = CONCEPTOS.Item("DAGU").Cap1
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days for concept DPTU come only from the captured Cap1. When not captured, the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            T = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DPTU").Capturado Then
                CONCEPTOS.Item("DPTU").Total = CONCEPTOS.Item("DPTU").Cap1
            Else
            End If


        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences (type F) for the period into DIASF. Being Overridable, it can be
    ''' replaced in a derived class.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim Filtro As String
            Dim dr() As DataRow
            Dim mDIAS As Integer = 0
            T = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS.Item("DIASF").Capturado Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            Else
                ' Absences are counted only when PagoVigencia is "NO". Otherwise the Total is left
                ' as it came in.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mFechaInicio As Date
                    Dim mFechafin As Date
                    ' Cut type "A" counts absences over the period's cut-off dates, and any other
                    ' value uses the period's own dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = PERIODO.FechaCorteInicial
                        mFechafin = PERIODO.FechaCorteFinal
                    Else
                        mFechaInicio = PERIODO.FechaInicial
                        mFechafin = PERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts at
                    ' that date, so earlier absences are ignored.
                    If T.FechaUltimoMov >= mFechaInicio And T.FechaUltimoMov <= mFechafin Then mFechaInicio = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechafin, "dd/MM/yyyy") & "') and (tipo ='F')"
                    dr = gdtFALTAS.Select(Filtro)
                    mDIAS = dr.Length
                    ' Payroll type "1" caps the count at 6, so 8 absences count as 6.
                    If T.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6
                    ' The computed count is also written into Cap1, while Capturado is left
                    ' unchanged.
                    CONCEPTOS.Item("DIASF").Cap1 = mDIAS
                    CONCEPTOS.Item("DIASF").Total = mDIAS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

End Class
