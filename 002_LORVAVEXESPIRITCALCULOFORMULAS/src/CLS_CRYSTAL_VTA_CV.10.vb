' Computes payroll deduction concepts for one worker in one period. Each method writes the Total
' of one entry in mCONCEPTOS, looked up by concept code. To do so it reads that entry's Capturado
' flag and captured amounts Cap1 to Cap3, the worker's category, company, branch, worker type and
' daily salary, and the period's month and bimester flags. Some methods also read accumulations in
' mANUALES or global parameters in gPARAMS02. Several use totals of other concepts (DNOM, DVAC,
' DPEND, 40, 41, 56), so those must be computed before these methods run. Any exception is shown
' in a message box and the rest of that method is skipped, so Total keeps whatever it held at that
' point.
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3, in that order. For example, Cap1
                ' 0 and Cap2 150 give 150. When all three are zero, Total is not reset and keeps
                ' its previous value.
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

    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same first-nonzero rule as concept 56A: Cap1, then Cap2, then Cap3. Total is
                ' left untouched when all three are zero.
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
        Try
            ' The base is the daily UMA when concept 58 has AplicaUma "SI", otherwise the
            ' SalarioMinimoDf parameter. Only company 012 uses it below. IIf evaluates both
            ' parameters before choosing one.
            Dim DescUMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS

                ' A captured fee always wins and is taken from Cap1 alone, even when Cap1 is zero.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' The flat union fee goes to category S workers when the fee parameter is
                    ' nonzero, unless the company is 001, 002, 003, 004, 005, 006 or 012.
                    ' Company 005 outside branch 005 also gets the flat fee. Every other case
                    ' falls through to the per-company rules below.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (Not (mTRABAJADOR.ClaveCompania.Trim = "001") And Not (mTRABAJADOR.ClaveCompania.Trim = "002") And Not (mTRABAJADOR.ClaveCompania.Trim = "003") And Not (mTRABAJADOR.ClaveCompania.Trim = "004") And Not (mTRABAJADOR.ClaveCompania.Trim = "006") And Not (mTRABAJADOR.ClaveCompania.Trim = "012") And Not (mTRABAJADOR.ClaveCompania.Trim = "005")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And Not (mTRABAJADOR.ClaveSucursal.Trim = "005")) Then
                        ' And binds tighter than Or, so the company-005-outside-branch-005
                        ' alternative grants the flat fee even when the category is not S or the
                        ' fee parameter is zero.
                        .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                    Else

                        ' Non-S workers who reach this point get no assignment, so Total keeps its
                        ' prior value. An S worker in a company not tested below also keeps the
                        ' prior Total.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Mid(...,1,2) tests the first two characters, so any worker type
                            ' starting with SM is excluded for company 001.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Not (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM") Then
                                ' Charges 3% of daily salary per nominal day. For example,
                                ' SueldoDiario 400 and DNOM 7 give 400 * 0.03 * 7 = 84.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total)
                            End If
                            ' Company 002 uses the same SM-prefix exclusion as 001 but charges 2%.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Not (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM") Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company 003 charges 3% over nominal, vacation and pending days
                                ' combined. For example, 400 with 5 + 2 + 0 days gives 84.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total))
                            End If
                            ' Company 004 charges the flat fee in the month-start period. Here
                            ' only the exact type SMA is excluded, not every SM prefix.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And Not (mTRABAJADOR.TipoTrabajador.Trim = "SMA") And mPERIODO.IsMesInicio Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                            End If

                            ' At month end the flat fee is charged again only when nothing was
                            ' accumulated for concept 58 this month, so the fee is taken once per
                            ' month. A period that is both month start and month end satisfies
                            ' both tests with the same result.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And Not (mTRABAJADOR.TipoTrabajador.Trim = "SMA") And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                            End If

                            ' Company 005 branch 005 pays the flat fee only in the month-end
                            ' period. Its other periods leave Total unchanged.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                ' Company 006 charges 2% of daily salary per nominal day, with no
                                ' worker-type exclusion.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                ' Company 012 charges half the UMA or minimum-wage base chosen
                                ' above. For example, a base of 100 gives 50.
                                .Item("58").Total = (DescUMA / 2)
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The inner With makes the leading dot refer to the worker, so concepts are
                ' reached through mCONCEPTOS by full name.
                With mTRABAJADOR
                    ' Only category S workers of companies 009 and 012 are handled. Everyone else
                    ' keeps the prior Total.
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                ' Each non-final period charges 34.5, and the month-end period
                                ' tops the month up to 69. For example, 34.5 already accumulated
                                ' gives 34.5. Math.Max floors the result at zero, so 80
                                ' accumulated gives 0 rather than a refund.
                                If mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58A").Total = Math.Max(0, 69 - mANUALES.Item("58A").AcumuladoMensual)
                                Else
                                    mCONCEPTOS.Item("58A").Total = 34.5
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Same eligibility as concept 58A: category S in company 009 or 012.
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            Else
                                ' The month-end period completes 5 per month. For example, 2.5
                                ' accumulated gives 2.5, and 0 accumulated gives 5. When the
                                ' accumulation is already 5 or more, the condition fails and the
                                ' per-period 2.5 applies, even at month end.
                                If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                Else
                                    mCONCEPTOS.Item("58B").Total = 2.5
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DescUMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DESCUMA2Veces1_2 As Double = DescUMA * 2 * 1.2
                ' Resetting first means an uncaptured worker outside category C ends with zero
                ' instead of a stale total.
                .Item("59").Total = 0
                If (.Item("59").Capturado) Then
                    ' Cap1 is taken as an amount and wins over Cap2.
                    If Not .Item("59").Cap1 = 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf Not .Item("59").Cap2 = 0 Then
                        ' Cap2 is a count multiplied by the Alimentos parameter. For example, 3
                        ' with Alimentos 25 gives 75.
                        .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                    Else
                        .Item("59").Total = 0
                    End If
                Else

                    ' Category C workers are charged the sum of concepts 40 and 41, which must
                    ' already hold their totals for this period.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first, so workers matching neither the capture nor the branch rule end
                    ' with zero.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else

                        If .CategoriaFactor.Trim = "S" Then
                            ' Only category S workers of company 005 in branch 005 get the
                            ' SeguroVidaSindicato parameter.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = (gPARAMS02.SeguroVidaSindicato)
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
                    ' Runs with no Capturado check: Cap1 days at the daily salary plus the fixed
                    ' amount Cap2. For example, 2 days at 400 plus 100 gives 900. When both are
                    ' zero the result is 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The Capturado flag decides, not the amount, so a captured zero overwrites any
                ' earlier total with zero. Uncaptured entries are left unchanged.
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
                ' Pass-through of Cap1 when captured. There is no fallback calculation.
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
                    ' A capture takes priority over the automatic charge.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Category S, company 001, and any type except exactly SMA get a fixed 5.
                        ' A type such as SM1 is still charged here.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And Not (.TipoTrabajador.Trim = "SMA") Then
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
                ' Captured Cap1 only. An uncaptured entry keeps whatever Total it already had.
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
                ' Same capture-only rule. Nothing is computed from worker or period data.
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
                ' Captured Cap1 becomes the total as entered, with no sign or range check.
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
                ' Three nested With blocks, with the innermost winning, so a leading dot here
                ' refers to mCONCEPTOS.
                With mPERIODO
                    With mCONCEPTOS
                        ' Concept 66 is charged only while concept 56 has a nonzero total this
                        ' period. Otherwise it is forced to zero.
                        If Not .Item("56").Total = 0 Then
                            If .Item("66").Capturado Then
                                ' First nonzero of Cap1, Cap2, Cap3. The final Else assigns Cap1,
                                ' which is zero there, so a capture of all zeros yields 0.
                                If Not (.Item("66").Cap1 = 0) Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf Not (.Item("66").Cap2 = 0) Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf Not (.Item("66").Cap3 = 0) Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                ' Spreads the PolizaSeguroInfonavit amount over the bimester. Once
                                ' the bimonthly accumulation reaches it, nothing more is charged.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' The last period of the bimester charges the remainder so
                                        ' the bimester total matches the policy. For example, with
                                        ' a policy of 30 and 20 accumulated, it charges 10.
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        ' Non-final periods charge an even share. For example, a
                                        ' policy of 30 over 4 periods gives 7.5 each.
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

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through. An uncaptured entry keeps its prior Total.
                If mCONCEPTOS.Item("67").Capturado Then
                    mCONCEPTOS.Item("67").Total = mCONCEPTOS.Item("67").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied only when the entry is flagged as captured.
                If mCONCEPTOS.Item("68").Capturado Then
                    mCONCEPTOS.Item("68").Total = mCONCEPTOS.Item("68").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule as the surrounding concepts.
                If mCONCEPTOS.Item("68A").Capturado Then
                    mCONCEPTOS.Item("68A").Total = mCONCEPTOS.Item("68A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The Capturado flag gates the copy of Cap1. Without it, Total is not touched.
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
                ' Captured Cap1 pass-through. Worker and period data are not consulted.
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
                ' A captured zero still overwrites the total.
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
                ' Copies Cap1 when captured. Cap2 and Cap3 are ignored for this concept.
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
                ' Capture-only rule. No automatic amount applies.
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
                ' Copies Cap1 only when captured.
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
                ' Captured Cap1 pass-through. This is separate from concept 59, which derives its
                ' own dining charge.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
