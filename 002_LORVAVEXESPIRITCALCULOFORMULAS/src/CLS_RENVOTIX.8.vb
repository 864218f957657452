' Calculates payroll deduction concepts for one worker and one period by writing each result into
' the Total of the matching entry in the concepts collection, not through a return value. Each
' routine first honours manually captured amounts (Cap1, Cap2, Cap3) and otherwise applies rules
' based on the worker's category, company and branch keys, the period flags, and the monthly
' accumulations in the annual collection. Shared parameters and lookup tables come from globals
' such as gPARAMS02, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several routines read
' day and earning concepts (DNOM, DVAC, DIASC, DPEND, SEPD, 40, 41), so those must already be
' calculated when these run. Each routine catches its own exceptions and shows them in a message
' box, so a failure leaves that Total as it was and calculation goes on.
Imports System.Windows.Forms

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "CLASE DES: DESCUENTOS NOMINA"
    '--------------------------------------------------------
    '56 - CREDITO INFONAVIT
    '56A - AJUSTE INFONAVIT 
    '56B - REEMBOLSO INFONAVIT
    '56C - COMPLEMENTO INFONAVIT
    '58 - CUOTA SINDICAL
    '58A - SEGURO DE VIDA CROC
    '58B - OTROS DESCUENTOS SINDICAL
    '59 - COMEDOR EMPLEADOS
    '--------------------------------------------------------
    '60 - SEGURO DE VIDA
    '61 - ANTICIPO SUELDO
    '62 - FALTANTE EN CAJA
    '63 - AHORRO INFONAVIT
    '65 - OTRAS DEDUCCIONES
    '65A - GASTOS FUNERALES
    '65B - ANTICIPO CAJA CHICA
    '65C - CONSUMO DE LLAMADAS
    '65D - AJUSTE AL NETO
    '65E - PAGO EN EXCESO
    '65F - TARJETA MAGNETICA
    '---------------------------------------------
#End Region

#Region "[CLASE: DESCUENTOS]"

    ''' <summary>
    ''' Computes concept 56 for the period, using one of four credit-type formulas. The day base is
    ''' either proportional days net of absences or the sum of paid-day concepts. Worker types not
    ''' in the four listed keep whatever Total they already had.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dRESULTADO As Double
        Dim dResult As Double
        Dim dTIPO As Double = 0

        Try
            Dim PE As CLS_PERIODO = mPERIODO
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dDIAS_TRABAJADOS As Double
            Dim dDIAS_MES As Double
            ' Category C workers always use a 30-day month. Other workers use the real length of
            ' the period's starting month, for example 28 for February.
            dDIAS_MES = CDbl(IIf(TR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(PE.FechaInicial.Year, PE.FechaInicial.Month)))
            Dim iAYUDA_DIAS As Integer = 0
            ' Adds one extra day only when all of these hold: the month has 31 days, the period
            ' category starts with Q or M, this is the month-end period, the worker is category C,
            ' and PagoConfianza is on. This offsets the 30-day month used above.
            If (DateTime.DaysInMonth(PE.FechaInicial.Year, PE.FechaInicial.Month) = 31) And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And (mPERIODO.IsMesFin = True) And (TR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) Then iAYUDA_DIAS = 1


            Dim sCLAUSULA As String
            Dim aTRS() As DataRow, jTRS As Integer

            With mCONCEPTOS.Item("56")
                ' A captured value wins over the formula: the first non-zero of Cap1, Cap2, Cap3
                ' is taken. If all three are zero, the Total is set to 0.
                If (.Capturado = True) Then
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

                    ' A suspended worker gets 0 (see the Else below) whatever the credit type.
                    If mTRABAJADOR.Tipo_mov_infonavit <> eTipoMovInfonavit.Suspension Then

                        If (mTRABAJADOR.TipoCredito = eTipoCreditoInf.TasaAnualUDIS) Or (mTRABAJADOR.TipoCredito = eTipoCreditoInf.CapConst_UDIS) Or (mTRABAJADOR.TipoCredito = eTipoCreditoInf.FactorDesc) Or (mTRABAJADOR.TipoCredito = eTipoCreditoInf.DescVSM) Then

                            ' Proportional mode starts from DiasCalculoInfonavit. It then
                            ' subtracts one day for each absence row and each disability row
                            ' between the credit start date and the period end.
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                dDIAS_TRABAJADOS = mTRABAJADOR.DiasCalculoInfonavit
                                ' Absence rows of types F, O, P, R and S for this worker are
                                ' counted. Each matching row counts as one day, so duplicate rows
                                ' would be subtracted twice.
                                sCLAUSULA = "(cve146='" & TR.Clave.Trim & "') and " & _
                                "(fha194>='" & Format(TR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PE.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo IN ('F','O','P','R','S'))"
                                aTRS = gdtFALTAS.Select(sCLAUSULA)
                                jTRS = aTRS.Length
                                sCLAUSULA = "(CLAVE_TRABAJADOR='" & TR.Clave.Trim & "') and " & _
                                "(FECHA>='" & Format(TR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PE.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo in ('I','M','T'))"
                                ' Disability rows of types I, M and T are added to the same count.
                                ' For example, 15 base days with 2 absences and 1 disability gives
                                ' 12 days.
                                aTRS = gdtINCAPACIDADES.Select(sCLAUSULA)

                                jTRS += aTRS.Length

                                dDIAS_TRABAJADOS = dDIAS_TRABAJADOS - jTRS

                                ' The result is floored at zero, so heavy absence can never
                                ' produce a negative deduction.
                                If dDIAS_TRABAJADOS <= 0 Then
                                    dDIAS_TRABAJADOS = 0
                                End If
                            Else
                                ' Non-proportional mode sums the paid-day concepts. This depends
                                ' on DNOM, DVAC, DIASC, DPEND and SEPD having been calculated
                                ' before this routine runs.
                                dDIAS_TRABAJADOS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                                dDIAS_TRABAJADOS = dDIAS_TRABAJADOS + iAYUDA_DIAS


                            End If

                            If mTRABAJADOR.TipoCredito = eTipoCreditoInf.TasaAnualUDIS Or mTRABAJADOR.TipoCredito = eTipoCreditoInf.DescVSM Then

                                ' Credits granted on or before the cutoff in this comparison look
                                ' up their percentage in the discount table by salary multiple.
                                ' Later credits use ValorCredito directly as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
#Region "Busqueda de tipo % de credito Infonavit"
                                    Dim dValorUtilizado As Double = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    ' The multiple is the integrated salary divided by the daily
                                    ' reference value, which depends on the AplicaUma flag. For
                                    ' example, 500 / 100 = 5 selects the row where Rango_inferior
                                    ' < 5 and Rango_superior >= 5.
                                    Dim dVSM As Double = mTRABAJADOR.SueldoIntegrado / dValorUtilizado
                                    Dim aDESCUENTO() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dVSM & " AND Rango_superior >= " & dVSM)
                                    ' If no range row matches, dTIPO stays 0 and the deduction
                                    ' becomes 0. Credit values of 20, 25 or 30 pick the matching
                                    ' column; any other value is used as the percentage itself.
                                    If aDESCUENTO.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            dTIPO = CDbl(aDESCUENTO(0).Item("20%"))
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            dTIPO = CDbl(aDESCUENTO(0).Item("25%"))
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            dTIPO = CDbl(aDESCUENTO(0).Item("30%"))
                                        Else
                                            dTIPO = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
#End Region

                                Else
                                    dTIPO = mTRABAJADOR.ValorCredito

                                End If

                                ' Percentage of integrated salary times days. For example, 25% of
                                ' 300 over 15 days is 25 * 300 * 15 / 100 = 1125.
                                .Total = (dTIPO * (mTRABAJADOR.SueldoIntegrado * dDIAS_TRABAJADOS)) / 100


                                ' Full-month amount at the same percentage, using the month length
                                ' from above.
                                dResult = mTRABAJADOR.SueldoIntegrado * dDIAS_MES * (dTIPO / 100)


                            ElseIf (mTRABAJADOR.TipoCredito = eTipoCreditoInf.CapConst_UDIS) Then
                                ' A fixed monthly amount is spread over the days worked. For
                                ' example, 1500 / 30 * 15 = 750.
                                .Total = (mTRABAJADOR.ValorCredito / dDIAS_MES) * dDIAS_TRABAJADOS

                                dResult = mTRABAJADOR.ValorCredito
                                dResult = (dResult / 30) * dDIAS_MES
                            ElseIf (mTRABAJADOR.TipoCredito = eTipoCreditoInf.FactorDesc) Then

                                ' In factor mode, a positive FactorSubcidio is multiplied by the
                                ' credit value. Otherwise the daily reference value chosen by
                                ' AplicaUma is used (Else branch).
                                If gPARAMS02.FactorSubcidio > 0 Then
#Region "Busqueda de Factor Subsidio"
                                    Dim dValorUtilizado2 As Object = gPARAMS02.FactorSubcidio
                                    ' The factor times the credit value is doubled, divided by the
                                    ' period's Dias_Bim, then multiplied by the days worked. For
                                    ' example, 2 * 100 * 2 / 60 * 15 = 100.
                                    .Total = ((((dValorUtilizado2 * mTRABAJADOR.ValorCredito) * 2) / PE.Dias_Bim) * dDIAS_TRABAJADOS)

                                    dResult = dValorUtilizado2 * mTRABAJADOR.ValorCredito
                                    dResult = (dResult / 30) * dDIAS_MES
#End Region
                                Else
#Region "Busqueda de Salario Mínimo General"
                                    Dim dValorUtilizado3 As Double = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    ' Same shape as the factor branch, with the daily reference
                                    ' value in place of the factor.
                                    .Total = ((((dValorUtilizado3 * mTRABAJADOR.ValorCredito) * 2) / PE.Dias_Bim) * dDIAS_TRABAJADOS)
                                    dResult = dValorUtilizado3 * mTRABAJADOR.ValorCredito
                                    dResult = (dResult / 30) * dDIAS_MES
#End Region
                                End If
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed; the concept keeps whatever Total was set before the
            ' failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B has no formula: only a captured Cap1 is copied. Uncaptured, its Total is left
    ''' unchanged.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 56, this does not check Capturado. It takes the first non-zero of Cap1 to Cap3, and
    ''' leaves Total unchanged when all three are zero.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as 56A. The extra parameters are not read here.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PE As CLS_PERIODO = mPERIODO
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dTS As Double = CDbl(IIf(CN("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            With CN.Item("58")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    ' Because And binds tighter than Or, this is true in two cases. The first is a
                    ' category S worker with a non-zero parameter amount whose company is none of
                    ' the six listed. The second is any worker of company 005 outside branch 005,
                    ' regardless of category.
                    If (TR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And (TR.ClaveCompania.Trim <> "001" And _
                                                                                                    TR.ClaveCompania.Trim <> "002" And _
                                                                                                    TR.ClaveCompania.Trim <> "003" And _
                                                                                                    TR.ClaveCompania.Trim <> "004" And _
                                                                                                    TR.ClaveCompania.Trim <> "006" And _
                                                                                                    TR.ClaveCompania.Trim <> "012") Or _
                       (TR.ClaveCompania.Trim = "005" And TR.ClaveSucursal.Trim <> "005") Then

                        .Total = gPARAMS02.CuotaSindicalMonto

                    Else

                        ' Each company check below assigns independently. When no check matches,
                        ' the Total keeps its previous value rather than being reset.
                        If TR.CategoriaFactor.Trim = "S" Then
                            ' For company 001, workers whose type does not start with SM pay 3% of
                            ' daily salary per DNOM day. For example, 200 * 0.03 * 15 = 90.
                            If TR.ClaveCompania.Trim = "001" And Mid(TR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Total = (TR.SueldoDiario * 0.03 * CN.Item("DNOM").Total)
                            End If
                            If TR.ClaveCompania.Trim = "002" And Mid(TR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Total = (TR.SueldoDiario * 0.02 * CN.Item("DNOM").Total)
                            End If
                            If TR.ClaveCompania.Trim = "003" Then
                                ' Company 003 uses 3% but over nominal, vacation and pending days
                                ' combined.
                                .Total = (TR.SueldoDiario * 0.03 * (CN.Item("DNOM").Total + CN.Item("DVAC").Total + CN.Item("DPEND").Total))
                            End If
                            '080315, fijo de acuerdo con listas 2015
                            If TR.ClaveCompania.Trim = "004" And TR.TipoTrabajador.Trim <> "SMA" And PE.IsMesInicio Then
                                .Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' In the month-end period, company 004 charges the fixed amount only
                            ' if nothing was accumulated this month. This keeps it to once a month
                            ' when the start period already charged it.
                            If TR.ClaveCompania.Trim = "004" And TR.TipoTrabajador.Trim <> "SMA" And CA.Item("58").AcumuladoMensual = 0 And PE.IsMesFin Then
                                .Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            '080315, fijo de acuerdo con listas 2015
                            '-------------------------------------------------------------------------------
                            'Sindicalizados hermosillo
                            'mensual
                            If TR.ClaveCompania.Trim = "005" And TR.ClaveSucursal.Trim = "005" And PE.IsMesFin Then
                                .Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            '-------------------------------------------------------------------------------
                            If TR.ClaveCompania.Trim = "006" Then
                                .Total = (TR.SueldoDiario * 0.02 * CN.Item("DNOM").Total)
                            End If
                            If TR.ClaveCompania.Trim = "012" Then
                                ' Company 012 pays half the parameter amount in every period.
                                .Total = gPARAMS02.CuotaSindicalMonto / 2
                            End If

                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012. The nested With blocks add
    ''' nothing, because every member access inside them is fully qualified except those on the
    ''' worker.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim = "S") Then
                                    If (mCONCEPTOS.Item("58A").Capturado = True) Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Targets 69 per month. The month-end period charges
                                        ' whatever is missing, for example 69 - 34.5 = 34.5, or 69
                                        ' if nothing was charged yet. Every other period charges
                                        ' 34.5.
                                        If (mPERIODO.IsMesFin = True) And (mANUALES.Item("58A").AcumuladoMensual < 69) Then
                                            ' If the month already reached 69 or more, the Else
                                            ' branch still charges 34.5 at month end.
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 34.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as 58A for companies 009 and 012, category S, with a monthly target of 5.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim = "S") Then
                                    If (mCONCEPTOS.Item("58B").Capturado = True) Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' At month end, the charge is 5 minus what was
                                        ' accumulated, for example 5 - 2.5 = 2.5. Other periods
                                        ' charge 2.5.
                                        If (mPERIODO.IsMesFin = True) And (mANUALES.Item("58B").AcumuladoMensual < 5) Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
                                        End If
                                    End If
                                End If
                            End If
                        End With

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 59: it is reset to 0, then set from the capture or, for category C, from
    ''' concepts 40 and 41.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PE As CLS_PERIODO = mPERIODO
                Dim dTS As Double = CDbl(IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) '2019
                Dim dTOPE As Double = dTS * 2 * 1.2
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as a direct amount. Cap2 is read as a quantity priced at
                    ' gPARAMS02.Alimentos; for example, 10 * 25 = 250.
                    If (.Item("59").Cap1 <> 0) Then

                        .Item("59").Total = .Item("59").Cap1

                    ElseIf (.Item("59").Cap2 <> 0) Then

                        .Item("59").Total = (.Item("59").Cap2) * gPARAMS02.Alimentos

                    Else

                        .Item("59").Total = 0

                    End If
                Else

                    ' Uncaptured category C workers get the sum of concepts 40 and 41, which must
                    ' already be calculated. Other categories stay at 0.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------
#End Region


#Region "[CLASE: PERCEPCIONES Y/O LIQUIDACIONES]"

#End Region

#Region "[CLASE: DESCUENTOS]"
    ''' <summary>
    ''' Concept 60A is reset to 0 first. So unless it is captured, or the worker is category S in
    ''' company 005 branch 005, the result is 0.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If TR.CategoriaFactor.Trim = "S" Then
                        If TR.ClaveCompania.Trim = "005" And TR.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Daily salary times the days in Cap1, plus the flat amount in Cap2. For example, 200 * 3 +
    ''' 100 = 700. There is no Capturado check, so both caps default into the formula.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: without a capture, the Total keeps its previous value.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then

                    .Item("63").Total = .Item("63").Cap1

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept, same rule as 63.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then

                    .Item("65").Total = .Item("65").Cap1

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '-------------------------------------------------------------------------------------------
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' For workers outside this rule the Total is not reset, so it keeps its
                    ' previous value.
                    If (TR.CategoriaFactor.Trim = "S") And (TR.ClaveCompania.Trim = "001") And (TR.TipoTrabajador.Trim <> "SMA") Then
                        .Item("65A").Total = 5
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function


    '16-05-06
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept, same rule as 65B.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept, same rule as 65B.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
