' Computes one worker's payroll deduction concepts for one period: the Infonavit credit and its
' adjustments, union dues and union insurance, canteen charge, salary advance and several manually
' entered deductions. Each method reads the worker, the period and the concept collection, then
' writes the result into the matching concept's Total in that shared collection; the function's
' own return value is never set. Where a concept is marked Capturado, the entered Cap1 to Cap3
' values usually take precedence over the computed rule. Some methods read other concepts' totals
' (DNOM, DVAC, DIASC, DPEND, SEPD, 40, 41), so those must be computed earlier in the same run.
' Every method catches its own exceptions and shows them in a message box, so a failure leaves
' that Total at its previous value and processing continues.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.CONFIG.MOD_VERSION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


    '************************************************************************************************************************
    '                           FORMULARIO DE CONCEPTOS  
    '************************************************************************************************************************
#Region "UNIDAD IV PERCEPCIONES-DEDUCCIONES"
    ''56
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim vGDIAS As Double, DIAs As Double, iFaltas As Integer, iPagoConfianza As Integer
        Dim gc As CLS_CONCEPTO
        Dim rFaltas() As DataRow, strFILTRO As String, xValorCredito As Double, xDelta As Double, rCREDITO() As DataRow, vcDAT As CLS_PERIODO
        Dim vTIPotRABAJADOR As CLS_TRABAJADORc, salario_minimo As Double, soporta As Double

        Try

            vcDAT = mPERIODO
            vc = mANUALES
            vTIPotRABAJADOR = mTRABAJADOR

            ' Number of days in the calendar month in which the period starts. For example, a
            ' period starting in January gives 31. This value is the divisor for the type 2
            ' proration below.
            vGDIAS = DateTime.DaysInMonth(vcDAT.FechaInicial.Year, vcDAT.FechaInicial.Month)

            iPagoConfianza = 0
            ' Adds one extra day to the non-proportional day count. This happens only in a 31-day
            ' month, for a period category starting with Q or M that closes the month, for a
            ' worker whose CategoriaFactor is C, and only when the global PagoConfianza flag is
            ' on. VB's And does not short-circuit, so every operand is evaluated.
            If vGDIAS = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And _
            mPERIODO.IsMesFin And vTIPotRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then iPagoConfianza = 1

            gc = mCONCEPTOS.Item("56")
            ' Captured values are checked in order, and the first nonzero one of Cap1, Cap2 and
            ' Cap3 becomes the Total. If all three are zero, the Total is forced to 0.
            If gc.Capturado Then
                If gc.Cap1 <> 0 Then
                    gc.Total = gc.Cap1
                Else
                    If gc.Cap2 <> 0 Then
                        gc.Total = gc.Cap2
                    Else
                        If gc.Cap3 <> 0 Then
                            gc.Total = gc.Cap3
                        Else
                            gc.Total = 0
                        End If
                    End If
                End If
            Else
                ' A Tipo_mov_infonavit of 1 zeroes the deduction. Any other value computes it only
                ' for credit types 1 to 4; for other credit types the Total is left unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' In proportional mode the count starts from DiasCalculoInfonavit and
                        ' drops one day for each absence row and each incapacity row dated from
                        ' the credit start to the period end. For example, 15 days with 2 absences
                        ' and 1 incapacity gives 12 days. A negative count is clamped to 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            DIAs = mTRABAJADOR.DiasCalculoInfonavit
                            '-------------------  (09 OCT 2012) ---------------------------------------------------------------------------------------
                            strFILTRO = "(cve146='" & vTIPotRABAJADOR.Clave.Trim & "') and " + _
                            "(fha194>='" & Format(vTIPotRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(vcDAT.FechaFinal, "dd/MM/yyyy") & "') " + _
                            "and (tipo IN ('F','O','P','R','S'))"
                            ' Absence rows of types F, O, P, R and S in the global absence table
                            ' are matched on the trimmed worker key. The dates are written into
                            ' the Select filter as dd/MM/yyyy text.
                            rFaltas = gdtFALTAS.Select(strFILTRO)
                            iFaltas = rFaltas.Length

                            strFILTRO = "(CLAVE_TRABAJADOR='" & vTIPotRABAJADOR.Clave.Trim & "') and " + _
                            "(FECHA>='" & Format(vTIPotRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(vcDAT.FechaFinal, "dd/MM/yyyy") & "') " + _
                            "and (tipo in ('I','M','T'))"
                            ' Incapacity rows of types I, M and T are added to the same count. The
                            ' date filter is the same as for absences.
                            rFaltas = gdtINCAPACIDADES.Select(strFILTRO)
                            iFaltas += rFaltas.Length
                            DIAs -= iFaltas
                            If DIAs <= 0 Then DIAs = 0
                        Else
                            ' In non-proportional mode the days are the sum of the day concepts
                            ' already totalled for this period, plus the extra day decided above.
                            DIAs = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + _
                            mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DIAs = DIAs + iPagoConfianza
                        End If
                        ' Credit types 1 and 4 are a percentage of the integrated daily salary.
                        ' For credits granted on or before the cut-off, the percentage comes from
                        ' the discount table; otherwise the worker's own ValorCredito is used as
                        ' the percentage.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If vTIPotRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                salario_minimo = GetSalarioMinimo_(vTIPotRABAJADOR, vcDAT)
                                ' The ratio of the integrated salary to the minimum wage selects
                                ' the table row. The lower bound is exclusive and the upper bound
                                ' inclusive, so a ratio of 2.5 matches a row with bounds 2 and 3.
                                soporta = vTIPotRABAJADOR.SueldoIntegrado / salario_minimo
                                rCREDITO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & soporta & " AND Rango_superior >= " & soporta)
                                If rCREDITO.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks the matching percentage
                                    ' column. Any other value uses ValorCredito directly. If no
                                    ' table row matches, xValorCredito stays 0 and the Total
                                    ' becomes 0.
                                    Select Case vTIPotRABAJADOR.ValorCredito
                                        Case 20
                                            xValorCredito = rCREDITO(0).Item("20%")
                                        Case 25
                                            xValorCredito = rCREDITO(0).Item("25%")
                                        Case 30
                                            xValorCredito = rCREDITO(0).Item("30%")
                                        Case Else
                                            xValorCredito = mTRABAJADOR.ValorCredito
                                    End Select
                                End If
                            Else
                                xValorCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' Total equals the percentage times the integrated salary times the
                            ' days, divided by 100. For example, 20 percent, a salary of 300 and
                            ' 15 days gives 900.
                            gc.Total = (xValorCredito * (mTRABAJADOR.SueldoIntegrado * DIAs)) / 100

                            xDelta = mTRABAJADOR.SueldoIntegrado * vGDIAS * (xValorCredito / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Credit type 2 is a fixed monthly amount prorated by calendar days.
                            ' For example, 3100 / 31 * 15 = 1500.
                            gc.Total = mTRABAJADOR.ValorCredito / vGDIAS * DIAs
                            xDelta = mTRABAJADOR.ValorCredito
                            xDelta = xDelta / 30 * vGDIAS
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Credit type 3 uses the worker's ValorCredito as a multiple of the
                            ' daily UMA or of the minimum wage, depending on Aplica_Uma. Twice
                            ' that amount is spread over the period's Dias_Bim and then multiplied
                            ' by the days. For example, a base of 100, a value of 20, 60 Dias_Bim
                            ' and 15 days gives 100 * 20 * 2 / 60 * 15 = 1000. IIf evaluates both
                            ' branches.
                            salario_minimo = IIf(vTIPotRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            gc.Total = (salario_minimo * mTRABAJADOR.ValorCredito * 2) / vcDAT.Dias_Bim * DIAs
                            xDelta = salario_minimo * mTRABAJADOR.ValorCredito
                            xDelta = xDelta / 30 * vGDIAS
                        End If
                    End If
                Else
                    gc.Total = 0
                End If
            End If
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller continues and concept 56 keeps
            ' whatever Total it had.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Concept 56B is only ever set from captured Cap1. Without a capture its Total is not touched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS

        Try
            vc = mCONCEPTOS
            Dim vcDAT As CLS_PERIODO = mPERIODO
            Dim vTIPotRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If vc.Item("56B").Capturado Then vc.Item("56B").Total = vc.Item("56B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Unlike 56, this does not check Capturado, and when all three captured values are zero it
    ''' leaves the existing Total in place instead of zeroing it.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            If vc.Item("56A").Cap1 <> 0 Then
                vc.Item("56A").Total = vc.Item("56A").Cap1
            Else
                If vc.Item("56A").Cap2 <> 0 Then
                    vc.Item("56A").Total = vc.Item("56A").Cap2
                Else
                    If vc.Item("56A").Cap3 <> 0 Then
                        vc.Item("56A").Total = vc.Item("56A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 56A, applied to concept 56C: Cap1, then Cap2, then Cap3, with no
    ''' change when all are zero.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            If vc.Item("56C").Cap1 <> 0 Then
                vc.Item("56C").Total = vc.Item("56C").Cap1
            Else
                If vc.Item("56C").Cap2 <> 0 Then
                    vc.Item("56C").Total = vc.Item("56C").Cap2
                Else
                    If vc.Item("56C").Cap3 <> 0 Then
                        vc.Item("56C").Total = vc.Item("56C").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        Finally

        End Try
    End Function

    ''58
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union dues for concept 58. A captured Cap1 wins; otherwise a fixed configured amount or
        ' a company-specific formula applies. If no rule matches, the Total is not reset.
        Dim mValor As Double
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim vcDAT As CLS_PERIODO
        Dim vTIPotRABAJADOR As CLS_TRABAJADORc
        Dim vcl As CLS_COLLECTION_CONCEPTOS
        Try

            vc = mCONCEPTOS
            vcDAT = mPERIODO
            vTIPotRABAJADOR = mTRABAJADOR
            vcl = mANUALES
            mValor = gPARAMS02.SalarioMinimoZona

            If vc.Item("58").Capturado Then
                vc.Item("58").Total = vc.Item("58").Cap1
            Else
                ' And binds tighter than Or, so this is true in two cases. The first is category S
                ' with a nonzero configured amount at a company outside 001 to 004, 006 and 012.
                ' The second is company 005 with a branch other than 005, whatever the category or
                ' configured amount.
                If _
                vTIPotRABAJADOR.CategoriaFactor.Trim = "S" And (gPARAMS02.CuotaSindicalMonto <> 0) And _
                (vTIPotRABAJADOR.ClaveCompania.Trim <> "001" And vTIPotRABAJADOR.ClaveCompania.Trim <> "002" And vTIPotRABAJADOR.ClaveCompania.Trim <> "003" And vTIPotRABAJADOR.ClaveCompania.Trim <> "004" _
                And vTIPotRABAJADOR.ClaveCompania.Trim <> "006" And vTIPotRABAJADOR.ClaveCompania.Trim <> "012") Or _
                (vTIPotRABAJADOR.ClaveCompania.Trim = "005" And vTIPotRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    vc.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' The company rules below are independent If statements, so the last one that
                    ' matches sets the value. For example, company 001 with a daily salary of 200
                    ' and 15 DNOM days gives 200 * 0.03 * 15 = 90.
                    If vTIPotRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "001" And Mid(vTIPotRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then vc.Item("58").Total = vTIPotRABAJADOR.SueldoDiario * 0.03 * vc.Item("DNOM").Total
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "002" And Mid(vTIPotRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then vc.Item("58").Total = vTIPotRABAJADOR.SueldoDiario * 0.02 * vc.Item("DNOM").Total
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "003" Then vc.Item("58").Total = vTIPotRABAJADOR.SueldoDiario * 0.03 * (vc.Item("DNOM").Total + vc.Item("DVAC").Total + vc.Item("DPEND").Total)
                        ' Company 004 is charged in the month's opening period. At month end it is
                        ' charged only if nothing has yet accumulated for 58 this month, which
                        ' gives one charge per month either way.
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "004" And vTIPotRABAJADOR.TipoTrabajador.Trim <> "SMA" And vcDAT.IsMesInicio Then vc.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "004" And vTIPotRABAJADOR.TipoTrabajador.Trim <> "SMA" And vcl.Item("58").AcumuladoMensual = 0 And vcDAT.IsMesFin Then vc.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "005" And vTIPotRABAJADOR.ClaveSucursal.Trim = "005" And vcDAT.IsMesFin Then vc.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "006" Then vc.Item("58").Total = vTIPotRABAJADOR.SueldoDiario * 0.02 * vc.Item("DNOM").Total
                        ' Company 012 pays half of the zone minimum wage each period.
                        If vTIPotRABAJADOR.ClaveCompania.Trim = "012" Then vc.Item("58").Total = mValor / 2
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Applies only to category S workers at companies 009 and 012. A captured Cap1 overrides the
    ''' computed rule.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS, vcl As CLS_COLLECTION_CONCEPTOS, vcDAT As CLS_PERIODO, vTrabajador As CLS_TRABAJADORc
        Try
            vc = mCONCEPTOS
            vcl = mANUALES
            vcDAT = mPERIODO
            vTrabajador = mTRABAJADOR
            If vTrabajador.ClaveCompania.Trim = "009" Or vTrabajador.ClaveCompania.Trim = "012" Then
                If vTrabajador.CategoriaFactor.Trim = "S" Then
                    If vc.Item("58A").Capturado Then
                        vc.Item("58A").Total = vc.Item("58A").Cap1
                    Else
                        ' Non-closing periods charge half of 69, which is 34.5. The closing period
                        ' charges whatever brings the month's accumulated amount up to 69: an
                        ' accumulated 34.5 yields 34.5, and 69 or more yields 0.
                        If vcDAT.IsMesFin And vcl.Item("58A").AcumuladoMensual < 69 Then
                            vc.Item("58A").Total = 69 - vcl.Item("58A").AcumuladoMensual
                        ElseIf vcDAT.IsMesFin Then
                            vc.Item("58A").Total = 0
                        Else
                            vc.Item("58A").Total = 69 / 2
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A with a monthly total of 5. Non-closing periods charge 2.5, and the closing
    ''' period tops the accumulated amount up to 5 or charges 0 if it is already reached.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS, vcl As CLS_COLLECTION_CONCEPTOS, vcDAT As CLS_PERIODO, vTrabajador As CLS_TRABAJADORc
        Try
            vc = mCONCEPTOS
            vcl = mANUALES
            vcDAT = mPERIODO
            vTrabajador = mTRABAJADOR
            If vTrabajador.ClaveCompania.Trim = "009" Or vTrabajador.ClaveCompania.Trim = "012" Then
                If vTrabajador.CategoriaFactor.Trim = "S" Then
                    If vc.Item("58B").Capturado Then
                        vc.Item("58B").Total = vc.Item("58B").Cap1
                    Else
                        If vcDAT.IsMesFin And vcl.Item("58B").AcumuladoMensual < 5 Then
                            vc.Item("58B").Total = 5 - vcl.Item("58B").AcumuladoMensual
                        ElseIf vcDAT.IsMesFin Then
                            vc.Item("58B").Total = 0
                        Else
                            vc.Item("58B").Total = 5 / 2
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        Finally

        End Try
    End Function


    ''59
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim v15max = New Double
        Dim vcDAT As CLS_PERIODO
        Dim vSalMin As Double
        Dim vTIPotRABAJADOR As CLS_TRABAJADORc

        Try

            vc = mCONCEPTOS
            vTIPotRABAJADOR = mTRABAJADOR
            vcDAT = mPERIODO
            vSalMin = gPARAMS02.SalarioMinimoDf
            v15max = vSalMin * 2 * 1.2

            ' Resetting first means an uncaptured worker outside category C ends with 0 rather
            ' than a stale value.
            vc.Item("59").Total = 0
            If vc.Item("59").Capturado Then
                If vc.Item("59").Cap1 <> 0 Then
                    vc.Item("59").Total = vc.Item("59").Cap1
                Else
                    If vc.Item("59").Cap2 <> 0 Then
                        ' Cap2 is treated as a quantity and multiplied by the configured Alimentos
                        ' amount. For example, 10 * 45 = 450.
                        vc.Item("59").Total = vc.Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        vc.Item("59").Total = 0
                    End If
                End If
            Else

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers are charged the sum of concepts 40 and 41, which must
                    ' already be totalled in this collection.
                    vc.Item("59").Total = vc.Item("40").Total + vc.Item("41").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''60A
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim vTrabajador As CLS_TRABAJADORc
        Try
            vc = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            ' The Total is reset before the rules apply. Without a capture, only category S
            ' workers at company 005 and branch 005 receive the configured SeguroVidaSindicato
            ' amount.
            vc.Item("60A").Total = 0
            If vc.Item("60A").Capturado Then
                vc.Item("60A").Total = vc.Item("60A").Cap1
            Else
                If vTrabajador.CategoriaFactor.Trim = "S" Then
                    If vTrabajador.ClaveCompania.Trim = "005" And vTrabajador.ClaveSucursal.Trim = "005" Then vc.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''61
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim vTIPotRABAJADOR As CLS_TRABAJADORc
        Try
            vTIPotRABAJADOR = mTRABAJADOR
            vc = mCONCEPTOS
            ' Cap1 is a number of days paid at the daily salary and Cap2 is an added fixed amount;
            ' Capturado is not checked. For example, 3 days at 250 plus 100 gives 850.
            vc.Item("61").Total = (vTIPotRABAJADOR.SueldoDiario * vc.Item("61").Cap1) + vc.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''63
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            ' Copied from captured Cap1 only. Otherwise the Total is left unchanged.
            If vc.Item("63").Capturado Then vc.Item("63").Total = vc.Item("63").Cap1
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''65
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            ' Copied from captured Cap1 only. Otherwise the Total is left unchanged.
            If vc.Item("65").Capturado Then vc.Item("65").Total = vc.Item("65").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''65A
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Dim vTrabajador As CLS_TRABAJADORc
        Try
            vc = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            If vc.Item("65A").Capturado Then
                vc.Item("65A").Total = vc.Item("65A").Cap1
            Else
                ' Without a capture, a fixed 5 is charged only for category S workers at company
                ' 001 whose TipoTrabajador is not SMA. Other workers keep their existing Total.
                If vTrabajador.CategoriaFactor.Trim = "S" And vTrabajador.ClaveCompania.Trim = "001" And vTrabajador.TipoTrabajador.Trim <> "SMA" Then vc.Item("65A").Total = 5
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''65B
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            ' Copied from captured Cap1 only. Otherwise the Total is left unchanged.
            If vc.Item("65B").Capturado Then vc.Item("65B").Total = vc.Item("65B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        Finally

        End Try
    End Function

    '65C 
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            ' Copied from captured Cap1 only. Otherwise the Total is left unchanged.
            If vc.Item("65C").Capturado Then vc.Item("65C").Total = vc.Item("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        Finally

        End Try
    End Function


    '65F 
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vc As CLS_COLLECTION_CONCEPTOS
        Try
            vc = mCONCEPTOS
            ' Copied from captured Cap1 only. Otherwise the Total is left unchanged.
            If vc.Item("65F").Capturado Then vc.Item("65F").Total = vc.Item("65F").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        Finally

        End Try
    End Function


#End Region

End Class
