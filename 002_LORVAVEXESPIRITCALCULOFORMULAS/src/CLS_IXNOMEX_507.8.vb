' Fills in the Total of each payroll deduction concept in the concept collection, which is keyed
' by concept code. Each method reads the worker, the period flags, the annual accumulators and the
' global parameters in gPARAMS02, and writes its result into the collection rather than returning
' it. A value captured by hand (Cap1, Cap2, Cap3) usually overrides any computed amount. Some
' methods read the Totals of other concepts (DNOM, DVAC, DPEND, 40, 41 and 56), so those must be
' calculated earlier in the same run. Any exception is shown in a message box and swallowed, so
' the run continues with whatever Total was already set.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES_ESPECIFICAS
Imports CONSORTIUM.Comunes.Funciones
Imports CONSORTIUM.Logic


Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO
#Region "Ajustes China"

    ''' <summary>
    ''' The first non-zero captured value wins, checked in the order Cap1, Cap2, Cap3. For example,
    ''' Cap1 = 0, Cap2 = 150 and Cap3 = 200 gives a Total of 150. If all three are zero, Total is
    ''' not reset and keeps its previous value.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("56A").Cap1 <> 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With
        Catch ex As Exception
            ' The error is reported but not rethrown, so the caller carries on and the concept
            ' keeps any Total assigned before the failure.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    'Infonavit

    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '56C - NO SUMA
        Try
            ' Uses the same first-non-zero rule as 56A, checking Cap1, then Cap2, then Cap3. When
            ' all three are zero, the existing Total is left untouched.
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '58 - Cuota Sindical
        Try
            With mCONCEPTOS
                Dim UMA As Double
                ' Chooses the daily UMA when the concept's AplicaUma flag is "SI", and the minimum
                ' wage otherwise. Only the company 012 branch below uses this value.
                UMA = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured entry overrides every company rule. Only Cap1 is used here, so Cap2
                ' and Cap3 are ignored for this concept.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S, a non-zero flat fee
                    ' and a company outside the listed ones) Or (company 005 with a branch other
                    ' than 005). The second half applies whatever the category or the fee. For
                    ' example, company 005, branch 010, category C still gets CuotaSindicalMonto.
                    ' And and Or do not short-circuit, so every Trim call runs, and an exception
                    ' from any of them lands in the Catch.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0 _
                    And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                    Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    Else

                        ' Workers who are not category S reach this point and leave the Total
                        ' unchanged.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' Company 001 charges 3% of daily salary for each payroll day. Types
                            ' whose first two letters are "SM" are skipped. For example,
                            ' SueldoDiario 400 with DNOM 15 gives 400 × 0.03 × 15 = 180.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total)
                            End If

                            ' Company 002 uses the same formula at 2%, so 400 × 0.02 × 15 = 120.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company 003 counts payroll, vacation and pending days together.
                                ' For example, 300 × 0.03 × (15 + 2 + 1) = 162.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total))
                            End If

                            ' Company 004 charges the flat fee in the period that starts the
                            ' month. The worker type is compared in full against "SMA", unlike the
                            ' two-letter prefix check used for 001 and 002.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' At month end, the company 004 fee is charged only if nothing has
                            ' accumulated for 58 this month. This covers a month whose starting
                            ' period did not charge it. A period flagged as both start and end
                            ' assigns the same amount twice.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0.0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                ' Company 012 charges half of the chosen daily base each period.
                                ' For example, a base of 100 gives 50.
                                .Item("58").Total = (UMA / 2)
                            End If

                        End If

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '58A - Seguro de Vida
            With mCONCEPTOS
                ' Only companies 009 and 012 carry this concept. For any other company, Total is
                ' left as it was.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else

                            ' Keeps the monthly total at 69. At month end it charges whatever is
                            ' still missing. In other periods it charges at most half (34.5),
                            ' limited by what remains and never below zero. For example, 0
                            ' accumulated gives 34.5. After 50 has been captured earlier, a
                            ' mid-month period gives min(34.5, 19) = 19. Once 69 has been reached,
                            ' the result is 0.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69.0 Then
                                .Item("58A").Total = 69.0 - mANUALES.Item("58A").AcumuladoMensual
                            Else
                                .Item("58A").Total = Math.Min(34.5, Math.Max(0.0, 69.0 - mANUALES.Item("58A").AcumuladoMensual))
                            End If

                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '58B - Otros Descuentos Sindical
            With mCONCEPTOS
                ' Like 58A, only companies 009 and 012 with category S are processed.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else

                            ' Uses the same monthly cap scheme as 58A, with a ceiling of 5 and at
                            ' most 2.5 per period. For example, with 2.5 already taken, the month
                            ' end charges the remaining 2.5. With 6 accumulated, the Max clamp
                            ' gives 0.
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5.0 Then
                                .Item("58B").Total = 5.0 - mANUALES.Item("58B").AcumuladoMensual
                            Else
                                .Item("58B").Total = Math.Min(2.5, Math.Max(0.0, 5.0 - mANUALES.Item("58B").AcumuladoMensual))
                            End If

                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " HAC "
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA As Double
                UMA = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim LIMITE As Double
                LIMITE = UMA * 2 * 1.2

                ' Total is reset before the branches. A worker with no capture who is not category
                ' C therefore ends at zero instead of keeping an earlier value.
                .Item("59").Total = 0.0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0.0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0.0 Then
                        ' Cap2 is a quantity priced at the Alimentos parameter. For example, 10 ×
                        ' 25 = 250.
                        .Item("59").Total = (.Item("59").Cap2) * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0.0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C workers are charged the sum of concepts 40 and 41, so those
                        ' Totals must already be calculated.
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
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                ' Reset first, so only a capture or the company 005 / branch 005 rule can produce
                ' a non-zero amount.
                .Item("60A").Total = 0.0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRAB.CategoriaFactor.Trim = "S" Then
                        If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" Then
                            ' This fixed amount is charged in every period, with no month or
                            ' accumulator check.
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
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Cap1 is taken as a number of days at the daily salary, and Cap2 as a fixed
                ' amount added on top. For example, 400 × 2 + 100 = 900. The Total is always
                ' recalculated, so it becomes zero when nothing is captured.
                .Item("61").Total = (mTRAB.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A capture-only concept: Cap1 becomes the Total. Without a capture, the existing
                ' Total is not touched. The methods that follow for 65, 65B, 65C, 65F, 67, 68,
                ' 68A, 69, 70, 71D, 72, 73, 74 and 75 use the same pattern.
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' A flat 5.0 per period applies only to company 001, category S workers whose
                    ' type is not exactly "SMA".
                    If mTRAB.CategoriaFactor.Trim = "S" And mTRAB.ClaveCompania.Trim = "001" And mTRAB.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5.0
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
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' This insurance is charged only when concept 56 has a non-zero Total. Otherwise
                ' it is forced to zero, so 56 must be calculated before this method.
                If .Item("56").Total <> 0.0 Then
                    If .Item("66").Capturado Then
                        ' Among captured values, the first non-zero one is used. If all three are
                        ' zero, the Cap1 fallback gives zero.
                        If .Item("66").Cap1 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else

                        ' Spreads the policy amount over the bimester. For example, a policy of 30
                        ' over 4 periods charges 7.5 per period. At the bimester end it charges 30
                        ' minus whatever has accumulated, so 22.5 accumulated gives 7.5.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPER.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
                            End If

                        Else
                            ' Once the accumulated amount has reached the policy, nothing more is
                            ' charged in this bimester.
                            .Item("66").Total = 0.0
                        End If
                    End If
                Else
                    .Item("66").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture-only deduction like the ones above: the Total stays unchanged unless Cap1 was
    ''' captured.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
