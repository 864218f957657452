' Computes payroll deductions for one worker and period, each method writing the Total of one
' item, looked up by code, in mCONCEPTOS. Most methods follow one shape: a captured amount (Cap1,
' sometimes Cap2 or Cap3) wins. Otherwise a rule picks an amount from the worker's company,
' category, type and branch, the period's place in its month or bimester, accumulations in
' mANUALES and amounts in gPARAMS02. Several rules read Totals of other items (DNOM, DVAC, DPEND,
' 40, 41, 56), so those must be computed first. Each method catches its own errors and shows them
' in a message box, leaving that Total as it stood.
Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'IMSS Complemento INFONAVIT
            With mCONCEPTOS
                ' Takes the first non-zero of Cap1, Cap2 and Cap3, in that order. For example,
                ' Cap1 0, Cap2 120 and Cap3 80 give 120. When all three are zero, Total is not
                ' touched and keeps whatever value it held before this call.
                If Not .Item("56C").Cap1 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf Not .Item("56C").Cap2 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf Not .Item("56C").Cap3 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            ' Any exception raised while reading or writing the items is only shown to the user.
            ' Nothing is rolled back, and the caller carries on with the next concept.
            System.Windows.Forms.MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim UMA As Double
            ' Base for company 012's fee below: the daily UMA parameter when the item's AplicaUma
            ' flag is "SI", otherwise the daily minimum wage. Any other flag value, including
            ' blank, selects the minimum wage. IIf reads both parameters either way.
            UMA = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' A captured item overrides every rule below, and only Cap1 is used.
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            ' And binds tighter than Or, so this reads as (category S, non-zero
                            ' CuotaSindicalMonto, company outside 029/002/003/004/006/012) Or
                            ' (company 005 with a branch other than 005). The second group alone
                            ' is enough: such a worker gets the fixed CuotaSindicalMonto whatever
                            ' their category. Companies in the list fall through to their own
                            ' formulas below.
                            If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "029" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            Else
                                ' The company checks below are separate Ifs, not ElseIf. A worker
                                ' matches only one company, though 004 has two conditions that may
                                ' both set the same amount. If no condition applies, Total is left
                                ' unchanged rather than zeroed.
                                If .CategoriaFactor.Trim = "S" Then
                                    ' Mid(...,1,2) tests the first two characters of the worker
                                    ' type, so every type starting with SM is skipped here; for
                                    ' 029 and 002 those types are charged under concept 77.
                                    ' Example: SueldoDiario 200 and 15 DNOM days give 200 × 0.03 ×
                                    ' 15 = 90.
                                    If ((.ClaveCompania.Trim = "029") And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If ((.ClaveCompania.Trim = "002") And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                        ' Same formula as company 029 but at 2%: 200 × 0.02 × 15 =
                                        ' 60.
                                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If (.ClaveCompania.Trim = "003") Then
                                        ' Company 003 has no worker-type exclusion and also counts
                                        ' vacation and pending days. With SueldoDiario 200 and 10
                                        ' + 3 + 2 days, the result is 200 × 0.03 × 15 = 90.
                                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                    End If
                                    ' Company 004, for any type other than exactly SMA, is charged
                                    ' the fixed amount in the month-start period.
                                    If (.ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio) Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' At month end, 004 is charged only while the month's
                                    ' accumulated 58 is still zero, so the fee is not repeated
                                    ' once something has accumulated.
                                    If (.ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin) Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' Company 005, branch 005, is charged the fixed amount only in
                                    ' the month-end period.
                                    If (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin) Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    If (.ClaveCompania.Trim = "006") Then
                                        ' Company 006 uses the 2% formula on DNOM days, with no
                                        ' worker-type exclusion.
                                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                    End If
                                    If (.ClaveCompania.Trim = "012") Then
                                        ' Company 012 pays half the base chosen at the top, e.g. a
                                        ' base of 100 gives 50.
                                        mCONCEPTOS.Item("58").Total = UMA / 2
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Only companies 009 and 012 in category S are handled. For any other
                            ' worker, 58A is left untouched, not zeroed.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        ' A captured Cap1 replaces the monthly top-up for this
                                        ' period.
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Monthly top-up to 69. Ordinary periods charge 34.5, and
                                        ' the month-end period charges whatever is missing, e.g.
                                        ' 69 − 34.5 already accumulated = 34.5. If the month has
                                        ' already reached 69, the month-end period charges 0.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        ElseIf mPERIODO.IsMesFin Then
                                            mCONCEPTOS.Item("58A").Total = 0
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
            System.Windows.Forms.MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Restricted, like 58A, to companies 009 and 012 in category S; other
                            ' workers keep their previous 58B Total.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' Same monthly top-up as 58A with a ceiling of 5. Ordinary
                                        ' periods charge 2.5, and the month-end period charges 5
                                        ' minus what has accumulated, e.g. 5 − 2.5 = 2.5. Once the
                                        ' month holds 5 or more, it charges 0.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
            System.Windows.Forms.MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Chooses the daily UMA parameter or the daily minimum wage from the item's
                    ' AplicaUma flag, as concept 58 does.
                    Dim UMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim LIMITE As Double = UMA * 2 * 1.2

                    ' Starting from zero means a worker who is neither captured nor in category C
                    ' ends with 0 rather than a stale value.
                    .Item("59").Total = 0
                    If .Item("59").Capturado Then
                        ' Cap1 is taken as the amount. Failing that, Cap2 is multiplied by
                        ' gPARAMS02.Alimentos, e.g. 3 × 20 = 60. With both zero, the Total stays
                        ' 0.
                        If Not .Item("59").Cap1 = 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf Not .Item("59").Cap2 = 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' Category C workers are charged the sum of items 40 and 41, so those must
                        ' already hold this period's Totals when this runs.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("59").Total = .Item("40").Total + .Item("41").Total
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Reset first, so every path that sets nothing ends at 0.
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        ' Only category S workers of company 005, branch 005, get the fixed
                        ' SeguroVidaSindicato amount; everyone else stays at 0.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                                .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Runs whether or not the item is captured. Cap1 counts days of salary and
                    ' Cap2 adds a fixed amount: SueldoDiario 300, Cap1 2 and Cap2 50 give 300 × 2
                    ' + 50 = 650. With both captures zero, the Total becomes 0.
                    mCONCEPTOS.Item("61").Total = .SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A capture-only concept: Cap1 is copied when captured. Otherwise Total is not
                    ' reset and keeps its earlier value.
                    If .Item("63").Capturado = True Then
                        .Item("63").Total = .Item("63").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' As with 63, only a captured Cap1 sets this Total.
                    If .Item("65").Capturado = True Then
                        .Item("65").Total = .Item("65").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A capture takes precedence over the fixed charge below.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Company 029 category S workers are charged a fixed 5. This test excludes
                        ' only the exact type SMA, whereas concept 58 excludes every type starting
                        ' with SM.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "029" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Set only from a captured Cap1; without a capture, the previous Total
                    ' remains.
                    If .Item("65B").Capturado Then
                        .Item("65B").Total = .Item("65B").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Capture-driven only; an uncaptured item keeps its earlier Total.
                    If .Item("65C").Capturado Then
                        .Item("65C").Total = .Item("65C").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Copies Cap1 when captured and otherwise leaves Total as it was.
                    If .Item("65F").Capturado Then
                        .Item("65F").Total = .Item("65F").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Concept 66 depends on item 56 already being computed for this period.
                        ' When 56 is zero, 66 is forced to 0 regardless of any capture.
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                ' The first non-zero of Cap1, Cap2 and Cap3 wins. When all three
                                ' are zero, the final branch copies Cap1, which is then zero.
                                If Not .Item("66").Cap1 = 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf Not .Item("66").Cap2 = 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf Not .Item("66").Cap3 = 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                ' Spreads gPARAMS02.PolizaSeguroInfonavit over the bimester: each
                                ' ordinary period charges an equal share and the last period
                                ' charges the remainder. Example: a policy of 30 over 4 periods
                                ' charges 7.5 per period; if 22.5 has accumulated by the bimester
                                ' end, that period charges 7.5. Once the accumulation reaches the
                                ' policy amount, every period charges 0.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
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
            System.Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only captured data drives this concept; without a capture, Total is left
                    ' untouched.
                    If .Item("67").Capturado Then
                        .Item("67").Total = .Item("67").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Copies the captured Cap1; uncaptured items keep their prior Total.
                    If .Item("68").Capturado Then
                        .Item("68").Total = .Item("68").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Set from Cap1 only when captured, otherwise unchanged.
                    If .Item("68A").Capturado Then
                        .Item("68A").Total = .Item("68A").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A capture-only concept with no computed fallback.
                    If .Item("69").Capturado Then
                        .Item("69").Total = .Item("69").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only a captured Cap1 writes the Total here.
                    If .Item("70").Capturado Then
                        .Item("70").Total = .Item("70").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured Cap1 becomes the Total; nothing is computed otherwise.
                    If .Item("71D").Capturado Then
                        .Item("71D").Total = .Item("71D").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Takes Cap1 when captured; an uncaptured item is not reset to 0.
                    If .Item("72").Capturado Then
                        .Item("72").Total = .Item("72").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Capture-driven; the Total is unchanged when the item is not captured.
                    If .Item("73").Capturado Then
                        .Item("73").Total = .Item("73").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Copies Cap1 for captured items only.
                    If .Item("74").Capturado Then
                        .Item("74").Total = .Item("74").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only a capture sets this Total; otherwise the previous value stays.
                    If .Item("75").Capturado Then
                        .Item("75").Total = .Item("75").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' The first two characters of the worker type must be SM; these are the
                        ' types skipped by concept 58 for companies 029 and 002. SM types in other
                        ' companies are left untouched.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "029" Or .ClaveCompania.Trim = "002" Then
                                ' 5% of daily salary per DNOM day, e.g. 200 × 0.05 × 15 = 150.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 charges a fixed 284 every time this runs, with no
                                ' month-start or month-end check.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        Finally
        End Try
    End Function

End Class
