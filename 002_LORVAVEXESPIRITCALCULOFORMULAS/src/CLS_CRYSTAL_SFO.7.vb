' Payroll deductions for one worker and period are worked out here, one method per concept key;
' each writes the Total of its concept in mCONCEPTOS and returns no value. Most methods follow one
' pattern: a captured concept (Capturado) takes its Cap1 value. Otherwise a rule decides the
' amount from the worker's company key, category factor, worker type and branch, from period
' flags, and from shared parameters in gPARAMS02. Some rules read totals of other concepts (DNOM,
' DVAC, DPEND, 40, 41, 56), so those must already be computed in the same collection. Caps per
' month or bimester subtract what mANUALES says was already taken.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.TRABAJADOR

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

   Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            ' Only a captured 56B gets a value; otherwise Total keeps whatever it held before the
            ' call, because nothing resets it to zero here.
            If .Item("56B").Capturado Then
                .Item("56B").Total = .Item("56B").Cap1
            Else
            End If
         End With

      Catch ex As Exception
         ' Any exception is reported in a message box and swallowed, so the method returns
         ' normally and Total keeps the value it had when the failure happened; every method below
         ' handles errors the same way.
         MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
      End Try
   End Function

   Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            ' Capturado is not checked; the first nonzero of Cap1, Cap2, Cap3 wins. For example,
            ' Cap1 = 0, Cap2 = 150 and Cap3 = 80 gives 150. If all three are zero, Total is left
            ' unchanged.
            If .Item("56A").Cap1 <> 0 Then
                .Item("56A").Total = .Item("56A").Cap1
            ElseIf .Item("56A").Cap2 <> 0 Then
                .Item("56A").Total = .Item("56A").Cap2
            ElseIf .Item("56A").Cap3 <> 0 Then
                .Item("56A").Total = .Item("56A").Cap3
            Else
            End If
         End With

      Catch ex As Exception
         MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
      End Try
   End Function


   Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS
            ' Same first-nonzero choice as 56A, for concept 56C: Cap1, then Cap2, then Cap3, with
            ' Total untouched when all three are zero.
            If .Item("56C").Cap1 <> 0 Then
                .Item("56C").Total = .Item("56C").Cap1
            ElseIf .Item("56C").Cap2 <> 0 Then
                .Item("56C").Total = .Item("56C").Cap2
            ElseIf .Item("56C").Cap3 <> 0 Then
                .Item("56C").Total = .Item("56C").Cap3
            Else
            End If
         End With

      Catch ex As Exception
         MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
      End Try
    End Function

   Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try

         ' The zone minimum wage is used only by the company 012 rule further down.
         Dim Salario As Double = gPARAMS02.SalarioMinimoZona

         With mCONCEPTOS
            ' A captured amount takes priority over every company rule below.
            If .Item("58").Capturado Then
                .Item("58").Total = .Item("58").Cap1
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" _
                And gPARAMS02.CuotaSindicalMonto <> 0 _
                And mTRABAJADOR.ClaveCompania.Trim <> "001" _
                And mTRABAJADOR.ClaveCompania.Trim <> "002" _
                And mTRABAJADOR.ClaveCompania.Trim <> "003" _
                And mTRABAJADOR.ClaveCompania.Trim <> "004" _
                And mTRABAJADOR.ClaveCompania.Trim <> "006" _
                And mTRABAJADOR.ClaveCompania.Trim <> "012" _
                Or _
                mTRABAJADOR.ClaveCompania.Trim = "005" _
                And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                ' In VB, And binds tighter than Or, so this branch runs in two cases. The first is
                ' a category S worker, with a nonzero CuotaSindicalMonto, at a company outside
                ' 001, 002, 003, 004, 006 and 012. The second is any worker at company 005 whose
                ' branch is not 005, whatever the category or amount. For example, company 007,
                ' category S and an amount of 100 gives 100. The And and Or operators do not
                ' short-circuit, so every Trim call runs each time.
                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                If mTRABAJADOR.ClaveCompania.Trim = "001" _
                    And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                    ' Three percent of the daily wage per day in DNOM, skipping worker types that
                    ' begin with SM. For example, a wage of 200 and 15 days gives 200 × 0.03 × 15
                    ' = 90.
                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "002" _
                    And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                    ' Same as company 001 but at two percent: a wage of 200 and 15 days gives 60.
                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                    ' Company 003 has no worker-type check and counts DNOM, DVAC and DPEND days
                    ' together. For example, 200 × 0.03 × (10 + 3 + 2) = 90.
                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "004" _
                    And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" _
                    And mPERIODO.IsMesInicio Then
                    ' Company 004 charges the flat amount in the period that starts the month.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "004" _
                    And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" _
                    And mANUALES.Item("58").AcumuladoMensual = 0 _
                    And mPERIODO.IsMesFin Then
                    ' At month end, company 004 charges only if nothing for 58 has accumulated
                    ' this month, so a month already charged at its start is not charged twice. A
                    ' period that both starts and ends the month assigns the same amount from both
                    ' checks.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "005" _
                    And mTRABAJADOR.ClaveSucursal.Trim = "005" _
                    And mPERIODO.IsMesFin Then
                    ' Company 005 branch 005 pays the flat amount only at month end, unlike its
                    ' other branches, which pay every period through the earlier branch.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    ' Half the zone minimum wage in every period; for example, 250 gives 125.
                    .Item("58").Total = Salario / 2
                End If
            Else
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
      End Try
   End Function

   Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            ' 58A is computed only for category S workers at companies 009 and 012; for anyone
            ' else, Total is left unchanged.
            If mTRABAJADOR.ClaveCompania.Trim = "009" _
                Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mPERIODO.IsMesFin Then
                        ' At month end, top the monthly accumulation up to 69. For example, 20
                        ' already taken gives 49; at 69 or more already taken it charges 0.
                        .Item("58A").Total = Math.Max(0, 69 - mANUALES.Item("58A").AcumuladoMensual)
                    Else
                        ' Half of the monthly 69, so with one earlier period in the month, the
                        ' month-end top-up is also 34.5.
                        .Item("58A").Total = 34.5
                    End If
                End If
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
      End Try
   End Function

   Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            ' Same company and category gate as 58A, applied to concept 58B.
            If mTRABAJADOR.ClaveCompania.Trim = "009" _
                Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mPERIODO.IsMesFin Then
                        ' At month end, top the monthly accumulation up to 5. For example, 2.5
                        ' already taken gives 2.5; at 5 or more already taken it charges 0.
                        .Item("58B").Total = Math.Max(0, 5 - mANUALES.Item("58B").AcumuladoMensual)
                    Else
                        ' Half of the monthly 5, so with one earlier period, the month-end top-up
                        ' is 2.5.
                        .Item("58B").Total = 2.5
                    End If
                End If
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
      End Try
   End Function

   Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            Dim SinIVA As Double = gPARAMS02.SalarioMinimoDf
            Dim IVA As Double = SinIVA * 2 * 1.2
            ' Total is reset first, so when no branch below assigns a value (not captured and
            ' category not C), the result is 0 rather than a stale amount.
            .Item("59").Total = 0

            If .Item("59").Capturado Then
                If .Item("59").Cap1 <> 0 Then
                    .Item("59").Total = .Item("59").Cap1
                ElseIf .Item("59").Cap2 <> 0 Then
                    ' With Cap1 zero, Cap2 is multiplied by the Alimentos parameter; for example,
                    ' Cap2 = 4 and Alimentos = 30 give 120.
                    .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    .Item("59").Total = 0
                End If

            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers get the sum of concepts 40 and 41, which must already be
                    ' computed in this collection.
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
            ' Reset to 0 so that workers matching no rule end with zero.
            .Item("60A").Total = 0
            If .Item("60A").Capturado Then
                .Item("60A").Total = .Item("60A").Cap1
            Else

                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "005" _
                And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' Only category S workers at company 005 branch 005 get the parameter
                        ' amount.
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End If
        End With

      Catch ex As Exception
         MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
      End Try
   End Function

   Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mTRABAJADOR
            With mCONCEPTOS
                ' Runs whether or not the concept was captured, and overwrites Total on every
                ' call. Cap1 multiplies the daily wage and Cap2 is added on top; for example, 300
                ' × 2 + 50 = 650, and empty captures give 0. The inner With means .Item refers to
                ' mCONCEPTOS, so the worker is named explicitly.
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
            ' Concept 63 changes only when captured; otherwise Total keeps its previous value.
            ' Concepts 65, 65B, 65C, 65F, 67, 68, 68A, 69, 70, 71D, 72, 73 and 74 below follow the
            ' same capture-only rule.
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

            ' A captured value overrides the flat charge below.
            If .Item("65A").Capturado Then
                .Item("65A").Total = .Item("65A").Cap1
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" _
                 And mTRABAJADOR.ClaveCompania.Trim = "001" _
                 And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                ' Flat 5 for category S workers at company 001. The whole trimmed type is compared
                ' with SMA, unlike the two-letter SM prefix check in 58, so a type such as SMB is
                ' charged here.
                .Item("65A").Total = 5
            End If
        End With

      Catch ex As Exception
         MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
      End Try
   End Function

   Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

   Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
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
                ' The innermost With is mCONCEPTOS, so every .Item below reads the concepts
                ' collection.
                With mCONCEPTOS
                    ' 66 is charged only while 56 has a nonzero total, so 56 must be computed
                    ' first; otherwise 66 is zeroed.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' Among captured values, the first nonzero of Cap1, Cap2 and Cap3 is
                            ' used; when all are zero, the final Else assigns Cap1, that is 0.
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
                            ' Nothing is charged once the bimester's accumulation has reached the
                            ' policy amount.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' At bimester end, the remainder is charged so the bimester
                                    ' totals exactly the policy amount. For example, a policy of
                                    ' 300 with 200 accumulated gives 100.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Earlier periods take an even share without checking the
                                    ' accumulation. For example, 300 over 4 periods gives 75, and
                                    ' the month-end remainder absorbs any difference.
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
            ' Housing deduction 67 is capture-only, like 63.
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
            ' Dentist deduction 68A is capture-only; uncaptured, it keeps its previous Total.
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
            ' Capture-only, so an uncaptured 70 keeps whatever Total it already held.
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
            ' Capture-only, like the other fixed deductions in this group.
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
            ' Capture-only; no rule fills 73 when nothing was captured.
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
            ' Capture-only; an uncaptured 74 is left unchanged.
            If .Item("74").Capturado Then
                .Item("74").Total = .Item("74").Cap1
            End If
         End With

      Catch ex As Exception
         MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
      End Try
   End Function

End Class
