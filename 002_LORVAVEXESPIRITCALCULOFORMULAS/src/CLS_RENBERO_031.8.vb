' Computes payroll deduction concepts for one worker in one period by writing the Total of entries
' in the concepts collection, each keyed by its concept code. Every function follows the same
' pattern: a Capturado flag or nonzero captured values Cap1 to Cap3 take priority, and otherwise a
' rule built from company key, branch, worker category and type, period flags and gPARAMS02 values
' decides the Total. Some rules read the Totals of other concepts in the same collection (DNOM,
' DVAC, DPEND, 40, 41, 56), so those must already be computed when these functions run. Annual
' accumulators in mANUALES keep monthly or bimonthly amounts from exceeding a limit on closing
' periods. Each function catches its own errors and shows them in a message box without
' rethrowing.
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports LORVAVEX.ESPIRIT.PROCNOM
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.SHARED

Imports System.Data.Odbc
Imports System.Windows.Forms
Imports MinetraCore.General

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "Claves de Configuración"
    '56C Infonavit
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Takes the first nonzero capture in the order Cap1, Cap2, Cap3; for example Cap1 0, Cap2
        ' 150 and Cap3 90 give a Total of 150. When all three are zero the Total is not assigned,
        ' so it keeps whatever value it already had.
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

    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Picks the daily base from the concept's AplicaUma flag: "SI" selects the UMA
                ' daily value, and any other text selects the minimum wage. Only the company 012
                ' rule below uses it. IIf evaluates both branches and returns Object, which is
                ' then converted to Double.
                Dim mPeriods As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured Cap1 overrides every company rule below.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S and a nonzero
                    ' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 006 and 012) Or
                    ' (company 005 and a branch other than 005). The second half checks neither
                    ' the category nor the amount, so company 005 outside branch 005 gets the flat
                    ' fee in every period. And does not short-circuit, so every Trim call is
                    ' evaluated.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim() <> "001" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012") Or mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Reached by category S workers of the listed companies, by company 005
                        ' branch 005, and by workers outside category S, who get no assignment.
                        ' The checks below are independent Ifs, and a company matches only its own
                        ' block.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                            If mTRABAJADOR.ClaveCompania.Trim() = "001" And Not Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                                ' Three percent of the daily salary times nominal days; for
                                ' example SueldoDiario 400 and DNOM 15 give 180. Types starting
                                ' with SM are skipped here and are charged through concept 77
                                ' instead.
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim() = "002" And Not Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                                ' Two percent for company 002; for example 400 × 0.02 × 15 gives
                                ' 120.
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                                ' Company 003 also counts vacation and pending days; for example
                                ' 400 with DNOM 12, DVAC 3 and DPEND 0 gives 400 × 0.03 × 15 =
                                ' 180.
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If
                            ' For company 004, excluding type SMA exactly, the flat fee is charged
                            ' in the period that starts the month.
                            If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Also charged at month end, but only when the monthly accumulator for
                            ' 58 is zero, so a fee already taken earlier in the month is not taken
                            ' twice.
                            If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Company 005 branch 005 pays the flat fee only at month end; other
                            ' branches of 005 were charged every period by the first condition.
                            If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                                ' Half of the daily base from AplicaUma; for example a base of 100
                                ' gives 50 per period.
                                .Item("58").Total = mPeriods / 2
                            End If

                        End If
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applies only to companies 009 and 012, and only to category S workers; all
                ' others keep their existing Total.
                If mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' Caps the monthly charge at 69. At month end the shortfall is
                            ' charged; for example 34.5 already accumulated gives 34.5, and 20
                            ' captured earlier gives 49.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58A").Total = 0
                            Else
                                ' Non-closing periods charge 34.5, so one earlier period plus the
                                ' month-end remainder add up to 69.
                                .Item("58A").Total = 69 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same scheme as 58A with a monthly limit of 5: non-closing periods charge 2.5,
                ' and month end charges 5 minus the accumulated amount, or zero once 5 is reached.
                If mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58B").Total = 0
                            Else
                                .Item("58B").Total = 5 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The daily base is chosen the same way as for concept 58.
                Dim mMontoDiari As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vLimite As Double = mMontoDiari * 2 * 1.2

                ' Reset first, so a capture with no values, or a worker outside category C, ends
                ' at zero instead of keeping an earlier value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is multiplied by gPARAMS02.Alimentos; for example Cap2 6 and
                        ' Alimentos 25 give 150. Cap1 takes priority when it is nonzero.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        ' Category C deducts the sum of the Totals of concepts 40 and 41, so those
                        ' concepts must be calculated before this one.
                        .Item("59").Total = (.Item("40").Total + .Item("41").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset so every worker who is not captured and not in category S of company 005
                ' branch 005 ends at zero; the SeguroVidaSindicato parameter is used only for that
                ' group.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADO As CLS_TRABAJADORc
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            mTRABAJADO = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS

            ' Runs with no Capturado check: daily salary times Cap1 plus Cap2. For example
            ' SueldoDiario 400, Cap1 2 and Cap2 100 give 900. With both captures zero the Total
            ' becomes zero.
            mCONCEPTO.Item("61").Total = mTRABAJADO.SueldoDiario * mCONCEPTO.Item("61").Cap1 + mCONCEPTO.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture assigns this concept; without one the Total is left untouched
                ' instead of being cleared.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule: Cap1 becomes the Total when Capturado is set.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' A flat 5 for category S in company 001, excluding the trimmed type "SMA"
                    ' exactly, unlike the SM prefix test used for concepts 58 and 77.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mTRABAJADOR.ClaveCompania.Trim() = "001" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Capture-only: there is no default rule, and an uncaptured Total is not reset.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Capture-only, with the same behaviour as the other direct-capture concepts.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Capture-only; Cap2 and Cap3 are ignored.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '15.08.2014
        Try
            With mCONCEPTOS
                ' Housing insurance is charged only when concept 56 has a nonzero Total in this
                ' run, so 56 must be computed first. Otherwise the Total is forced to zero even
                ' when 66 is captured.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        'FOLIO 192
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If

                    Else
                        ' Without a capture, the policy amount is spread across the bimester until
                        ' the annual collection's bimonthly accumulator reaches it. For example,
                        ' with a policy of 300 and PeriodosBimestre 4, each period charges 75. The
                        ' closing period charges the remainder, so 225 accumulated gives 75 and
                        ' 250 gives 50.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then 'Foioo 236
                            If mPERIODO.IsBimestreFin = True Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                            End If
                        Else
                            ' The policy is already fully collected for the bimester, so nothing
                            ' is charged.
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; the Total is not touched when there is no capture.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only, like the other direct-entry deductions in this region.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function


    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '15.08.2014
        Try
            With mCONCEPTOS
                ' Capture-only; Cap1 is copied as entered.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'agregada 250803 para musicos'
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Covers worker types whose trimmed code starts with SM, the group that
                    ' concept 58 skips for companies 001 and 002.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim() = "001" Or mTRABAJADOR.ClaveCompania.Trim() = "002" Then
                            ' Five percent of the daily salary times nominal days; for example 400
                            ' × 0.05 × 15 gives 300.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim() = "004" Then
                            ' Company 004 charges a fixed 284 in every period, with no month-start
                            ' or month-end check, unlike its concept 58 rule.
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
