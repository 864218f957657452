' Computes payroll deduction concepts for one worker and one period. Each method writes the Total
' of its own concept code in the mCONCEPTOS collection and returns no value. A captured entry
' (Capturado with Cap1, Cap2 or Cap3) usually takes precedence over the calculated rule. Otherwise
' the rule branches on the worker's company key, branch key, category factor and worker type, on
' period flags such as month or bimester start and end, and on amounts already accumulated in
' mANUALES. Several rules read the Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so
' those concepts must already be calculated when these methods run.
Imports LORVAVEX.ESPIRIT.CLS_PROC_NOMINA
Imports LORVAVEX.ESPIRIT.DATA
Imports Procnasa
Imports Procnasa.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Picks the first nonzero capture field in the order Cap1, Cap2, Cap3. For example, Cap1 = 0,
    ''' Cap2 = 150 and Cap3 = 80 gives a Total of 150. When all three are zero, no branch runs and
    ''' the Total keeps whatever value it already held. The Capturado flag is not consulted here,
    ''' unlike most other concepts in this class.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    '///////////////////////////////////////////////////////////////////////////////
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Inside the innermost With, a leading dot refers to mTRABAJADOR. So
                    ' .ClaveCompania, .ClaveSucursal, .CategoriaFactor, .TipoTrabajador and
                    ' .SueldoDiario are the worker's fields, while the period and concept
                    ' collections are always named explicitly.
                    With mTRABAJADOR

                        ' Chooses the daily base that only company 012 uses below: the daily UMA
                        ' parameter when concept 58 is flagged to apply it, otherwise the daily
                        ' minimum wage. IIf reads both parameters before it chooses.
                        Dim UMADIARIO As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' A captured amount wins outright. Cap1 becomes the Total and the method
                        ' exits before any company rule is examined.
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Exit Function
                        End If

                        'Consorcio
                        If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") _
                            Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            ' And binds tighter than Or, so this branch is taken in two cases. The
                            ' first is a category S worker, a nonzero fixed union-fee parameter
                            ' and a company other than 001, 002, 003, 004, 006 or 012. The second
                            ' is company 005 with a branch other than 005, whatever the category.
                            ' In both cases the worker pays the flat CuotaSindicalMonto every
                            ' period.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            ' The remaining category S workers pass through separate If blocks
                            ' keyed by company. Each company can receive only one kind of amount,
                            ' and when no block matches, the Total is not written at all.
                            If .CategoriaFactor.Trim = "S" Then

                                ' Percentage fee for company 001: daily salary times 3% times the
                                ' payroll days held in DNOM, e.g. 300 × 0.03 × 15 = 135. Worker
                                ' types whose trimmed value starts with SM are skipped here;
                                ' concept 77 charges that group.
                                If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then '3%
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                ' Same formula at 2% for company 002, e.g. 300 × 0.02 × 15 = 90,
                                ' again skipping types that start with SM.
                                If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then '2%
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                If .ClaveCompania.Trim = "003" Then
                                    ' Company 003 charges 3% for every worker type and adds the
                                    ' DVAC and DPEND days to the payroll days. For example, 10 + 3
                                    ' + 2 = 15 days at a daily salary of 200 gives 90.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total) '3%
                                End If
                                ' Company 004, except for the exact type SMA, is charged the fixed
                                ' amount in the period flagged as the start of the month.
                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' At month end, company 004 is charged again only when nothing has
                                ' accumulated yet for concept 58 in this month. A month whose
                                ' first period already took the fee is therefore not charged
                                ' twice.
                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' Company 005 branch 005 is charged the fixed amount only in the
                                ' month-end period, and only when the first branch above did not
                                ' already apply.
                                If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                If .ClaveCompania.Trim = "006" Then
                                    ' Company 006 charges 2% of daily salary per payroll day and,
                                    ' unlike 001 and 002, does not exclude SM worker types.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total '2%
                                End If
                                'Panificadora
                                If .ClaveCompania.Trim = "012" Then
                                    ' Company 012 charges half of the daily base chosen at the
                                    ' top. A daily base of 100 gives 50 per period.
                                    mCONCEPTOS.Item("58").Total = UMADIARIO / 2
                                End If
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are shown to the user and swallowed, so the caller gets no signal and the
            ' Total stays as it was last written.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' The innermost With is the worker, so the dotted keys here are the
                            ' worker's. Only companies 009 and 012 with category S are affected;
                            ' for every other worker the Total is left untouched.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    ' A captured Cap1 overrides the rule and ends the method.
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                        Exit Function
                                    End If
                                    ' The rule aims at 69 per month. Ordinary periods charge 34.5,
                                    ' and the month-end period charges whatever is still missing
                                    ' from what concept 58A accumulated this month. With 34.5
                                    ' already accumulated, the month end charges 34.5; with 20
                                    ' accumulated, it charges 49.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 34.5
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
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Uses the same company and category filter as concept 58A, with a
                            ' monthly target of 5 collected at 2.5 per period.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                        Exit Function
                                    End If
                                    ' At month end with less than 5 accumulated, the remainder is
                                    ' charged: 2.5 accumulated gives 2.5, and 1 accumulated gives
                                    ' 4.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        ' Every other case lands here, including a month-end
                                        ' period whose accumulated amount already reaches 5. That
                                        ' period still charges 2.5.
                                        mCONCEPTOS.Item("58B").Total = 2.5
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
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim UMADIARIO As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim UMACOMEDOR As Double = (UMADIARIO * 2) * 1.2
                        ' The Total is reset first, so a worker who is neither captured nor
                        ' category C ends with 0 rather than a value left from an earlier
                        ' calculation.
                        mCONCEPTOS.Item("59").Total = 0
                        ' Captured input works in two modes. A nonzero Cap1 is taken as the amount
                        ' itself. Otherwise a nonzero Cap2 is multiplied by the Alimentos
                        ' parameter, e.g. Cap2 = 5 and Alimentos = 40 gives 200. When both are
                        ' zero, the Total is 0.
                        If mCONCEPTOS.Item("59").Capturado Then
                            'VERIFICAMOS SI CAPTURO UMA
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                'esto se calcula en nomina41.4y41.5
                                If mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                                Else
                                    mCONCEPTOS.Item("59").Total = 0
                                End If
                            End If
                        Else
                            ' Category C workers without a capture are charged the sum of concepts
                            ' 40 and 41, so both must already hold their Totals for this period.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset to 0 so that only the captured amount or the branch rule below can
                    ' produce a nonzero Total.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Only category S workers of company 005, branch 005, receive the
                        ' SeguroVidaSindicato parameter. Every other uncaptured worker keeps the 0
                        ' set above.
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' This concept does not check Capturado; the Total is always rewritten as
                    ' daily salary times Cap1 plus Cap2. With a daily salary of 250, Cap1 = 2 and
                    ' Cap2 = 100, the Total is 600; with both captures zero, it is 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept. The Total is set from Cap1 when flagged Capturado.
                ' Otherwise nothing is written and, since there is no reset, the Total keeps its
                ' existing value.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 of 0 still overwrites the Total with 0, unlike concept 56C,
                ' which skips zero capture fields.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Uncaptured category S workers of company 001 pay a fixed 5 per period.
                        ' Only the exact type SMA is excluded, unlike the SM prefix test used for
                        ' concept 58.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 is read; values in Cap2 or Cap3 do not affect this concept.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' This concept is charged only when concept 56 already has a nonzero
                            ' Total for the period, so 56 must be calculated earlier. Otherwise
                            ' the Total is forced to 0, even when a capture exists.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS.Item("66").Capturado Then
                                    ' With a capture, the first nonzero of Cap1, Cap2 and Cap3 is
                                    ' used. If all three are zero, the final branch copies Cap1,
                                    ' which gives 0.
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    Else
                                        If mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                            mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                        Else
                                            If mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                            Else
                                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without a capture, the PolizaSeguroInfonavit amount is
                                    ' spread across the bimester while the bimester's accumulated
                                    ' amount is still below it. Ordinary periods charge the policy
                                    ' divided by PeriodosBimestre, and the bimester-end period
                                    ' charges the remainder. With a policy of 300 over 4 periods,
                                    ' three periods charge 75 each and the last charges 300 − 225
                                    ' = 75. Once the accumulated amount reaches 300, the charge is
                                    ' 0.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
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
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same Cap1 copy as the other capture-only deductions, with no company, category
                ' or period condition.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When Capturado is false, the Total is neither reset nor recalculated, so a value
                ' set earlier for this concept carries through.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////////////
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 wins over the rule below.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Applies only to worker types whose first two characters after trimming
                        ' are SM. This is the same group that concept 58 skips for companies 001
                        ' and 002.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' 5% of daily salary per payroll day in DNOM, e.g. 200 × 0.05 × 15
                                ' = 150.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 charges a fixed 284 per period. SM workers of other
                                ' companies get no Total written.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

End Class
