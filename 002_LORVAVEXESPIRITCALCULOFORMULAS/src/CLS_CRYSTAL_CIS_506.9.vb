' Computes payroll deduction amounts for one worker in one period, one method per concept code
' from 56C through 77. When its rules apply, each method writes that concept's Total in
' mCONCEPTOS. In most methods a captured value (Cap1, sometimes Cap2 or Cap3) takes priority;
' otherwise a rule picks the amount from the worker's company key, branch, category factor and
' worker type, the period flags, and the shared settings in gPARAMS02. Concepts capped per month
' or per bimester read the amount already accumulated from mANUALES, so that the last period
' charges only the remainder. Some methods read the Totals of other concepts (DNOM, DVAC, DPEND,
' 40, 41, 56), so those must be filled earlier in the run. Every method catches any exception,
' shows it in a message box with the method name, and returns without rethrowing.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the Total, without checking Capturado;
    ''' for example, Cap1 0, Cap2 120 and Cap3 80 gives 120. When all three are zero the Total is
    ''' not written and keeps whatever value it already held.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vUmaSm As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            ' IIf evaluates both settings and returns the daily UMA when the
                            ' concept's AplicaUma flag is exactly "SI", otherwise the minimum wage
                            ' setting. Only the company 012 rule below uses this value.
                            vUmaSm = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' A captured concept wins outright: Cap1 becomes the Total and none of
                            ' the company rules below are evaluated.
                            If mCONCEPTOS.Item("58").Capturado = True Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                ' And binds tighter than Or, so this is true in two cases. The
                                ' first is category "S", a non-zero CuotaSindicalMonto and a
                                ' company key outside 001–006 and 012. The second is company 005
                                ' at any branch other than 005, whatever the category or amount,
                                ' so that worker gets CuotaSindicalMonto even when it is zero.
                                If (mTRABAJADOR.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    ' Leaving here keeps the per-company formulas below from
                                    ' overwriting the flat amount just set.
                                    Exit Function
                                End If
                                ' These are separate If blocks, not ElseIf, but each tests a
                                ' different company key, so only one key's rules can fire. A
                                ' worker matching none of them, such as company 001 with a type
                                ' starting with "SM", keeps the Total already held.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                        ' Three percent of daily salary times the payroll days in
                                        ' DNOM; with SueldoDiario 300 and DNOM 15 this is 300 ×
                                        ' 0.03 × 15 = 135. Mid takes the first two characters, so
                                        ' every type beginning with "SM" is excluded.
                                        mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                        mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                        ' Company 003 applies the rate to payroll, vacation and
                                        ' DPEND days together, with no worker-type restriction;
                                        ' for example, 300 × 0.03 × (10 + 3 + 2) = 135.
                                        mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                    End If
                                    ' For company 004 only the exact type "SMA" is excluded, and
                                    ' the flat amount is charged in the period flagged as the
                                    ' start of the month.
                                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' Here .Item resolves to mANUALES, the innermost With, so the
                                    ' month-end charge applies only when nothing has accumulated
                                    ' for the month yet. When one period is both month start and
                                    ' month end, both blocks assign the same amount.
                                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And .Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' Company 005 at branch 005 is the only case that reaches here
                                    ' for that company, because other branches left the method
                                    ' above; it is charged once, at month end.
                                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                        mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                        ' Half of the value chosen at the top; a daily value of
                                        ' 100 gives 50.
                                        mCONCEPTOS.Item("58").Total = vUmaSm / 2
                                    End If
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

    ''' <summary>
    ''' Applies only to companies 009 and 012 with category factor "S"; for every other worker the
    ''' Total is not touched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Tops the month up to a total of 69. With 34.5 already
                                        ' accumulated, the last period charges 34.5. With nothing
                                        ' accumulated, it charges the full 69, and with 69 reached,
                                        ' 0. The accumulated figure is read from mANUALES.
                                        If (mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69) Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        ElseIf mPERIODO.IsMesFin Then
                                            mCONCEPTOS.Item("58A").Total = 0
                                        Else
                                            ' This is the per-period amount in periods other than
                                            ' month end.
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

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Same company and category gate as 58A; other workers keep their
                            ' current Total.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' Same month-capping scheme as 58A with a cap of 5:
                                        ' non-final periods charge 2.5, and the month-end period
                                        ' charges what is left. With 2.5 accumulated that is 2.5,
                                        ' with 1 accumulated it is 4, and with 5 or more it is 0.
                                        If (mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5) Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        ElseIf mPERIODO.IsMesFin Then
                                            mCONCEPTOS.Item("58B").Total = 0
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

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vUmaSM As Double
                        ' Picks the daily UMA when AplicaUma is exactly "SI", otherwise the
                        ' minimum wage setting.
                        vUmaSM = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vTopeConsumoChofer As Double
                        vTopeConsumoChofer = vUmaSM * 2 * 1.2
                        ' Resetting first makes a non-captured worker of any category other than
                        ' "C" end at 0 rather than keep an earlier value.
                        mCONCEPTOS.Item("59").Total = 0
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                ' Cap2 is a count multiplied by the Alimentos setting; for
                                ' example, 4 × 25 = 100.
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                ' A captured entry with both Cap1 and Cap2 at zero yields 0.
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Adds the Totals of concepts 40 and 41 as they stand at this
                                ' moment, so those concepts must already have been computed for
                                ' this worker and period.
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

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset so that only a captured value or the company 005 / branch 005 rule can
                    ' leave a non-zero amount.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                ' Only category "S" workers of company 005 at branch 005 receive
                                ' the SeguroVidaSindicato setting; everyone else stays at 0.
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

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs without checking Capturado: Cap1 counts days of salary and Cap2 adds a
                    ' fixed amount. With SueldoDiario 300, Cap1 2 and Cap2 150 this gives 750;
                    ' with both captures at zero it gives 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 only when captured. The Total is not reset otherwise, so an
                ' uncaptured concept keeps whatever it held before.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy; without a capture the Total is left unchanged.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount replaces the fixed rule below.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Fixed charge of 5 for company 001, category "S". Only the exact type
                        ' "SMA" is excluded here, whereas concept 58 excludes every type starting
                        ' with "SM". Workers outside this rule keep their current Total.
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

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Written only when captured; uncaptured workers keep their previous Total.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only copy; there is no default amount.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only; the Total is otherwise left as it was.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' The whole concept depends on concept 56 already holding a non-zero
                            ' Total for this worker, so 56 must be computed first; otherwise the
                            ' Total is forced to 0.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS.Item("66").Capturado Then
                                    ' Takes the first non-zero of Cap1, Cap2 and Cap3.
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' Reached only when all three captures are zero, so the
                                        ' Total becomes 0.
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' .Item resolves to mANUALES, the innermost With, so this
                                    ' compares the amount already charged in the bimester with the
                                    ' PolizaSeguroInfonavit setting.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            ' The bimester's last period charges only the
                                            ' remainder; with a setting of 100 and 60 already
                                            ' accumulated, this charges 40.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        Else
                                            ' Other periods charge an even share; with a setting
                                            ' of 100 and PeriodosBimestre 4, each period charges
                                            ' 25, and after three periods the last one charges 100
                                            ' − 75 = 25.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        ' Once the accumulated amount reaches the setting, nothing
                                        ' more is charged, even in the final period.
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

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of Cap1; no reset when not captured.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Written only when captured.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy; the Total is otherwise untouched.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Written only when captured; there is no default rule.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only; uncaptured workers keep their existing Total.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 only when captured.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only; no reset or default.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Written only when captured.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of Cap1.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount overrides the worker-type rules.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Only worker types whose first two characters are "SM" are charged; other
                        ' types keep their current Total.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of daily salary times payroll days; with
                                ' SueldoDiario 300 and DNOM 15 this is 300 × 0.05 × 15 = 225.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 charges a fixed 284 per run, regardless of days or
                                ' salary.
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
