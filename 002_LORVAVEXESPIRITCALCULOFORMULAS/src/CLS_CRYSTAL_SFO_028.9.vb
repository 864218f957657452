' These functions compute payroll deduction concepts 56A through 75 for one worker in one period.
' They receive the worker, the period and the concept collection keyed by concept code. They write
' their result only into that concept's Total; the Function itself returns nothing. Inputs are the
' captured values (Capturado, Cap1 to Cap3), totals of other concepts, annual accumulators in
' mANUALES, and global parameters in gPARAMS02. Concepts that read DNOM, DVAC, DPEND, 40, 41 or 56
' need those totals computed earlier in the run. Each function catches its own exceptions and
' shows them in a message box, so the run goes on.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_NOMINA

Imports MinetraLogic.CLS_FORMULA
Imports MinetraLogic.CLS_CONCEPTO
Imports MinetraLogic.CLS_COLLECTION_CONCEPTOS
Imports MinetraLogic.CLS_DEPARTAMENTOS_COLLECTION
Imports MinetraLogic.CLS_NOMINAS_PATRON_COLLECTION
Imports MinetraLogic.CLS_TIEMPoEXTRA_COLLECTION
Imports MinetraLogic.CLS_INCAPACIDADES_COLLECTION
Imports MinetraLogic.CLS_TIPOS_NOMINAS_COLLECTION
Imports MinetraLogic.CLS_SALDOS_COLLECTION


Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero capture in the order Cap1, Cap2, Cap3; for example Cap1 = 0, Cap2 =
    ''' 150, Cap3 = 300 gives 150. When all three are zero nothing is assigned, so Total keeps
    ''' whatever value it already had.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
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
            ' Any exception inside the With block is only displayed and swallowed. Total keeps its
            ' value from before the failing line, and the caller sees no error.
            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero-capture rule as 56A, applied to concept 56C. The extra collections it
    ''' receives are not read here.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            System.Windows.Forms.MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues (concept 58). A capture always wins. Otherwise a flat parameter amount or a
    ''' per-company formula applies, and only the branches shown assign Total; workers matching none
    ''' of them keep the prior Total.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Picks the daily UMA when the concept is flagged "SI", else the minimum wage;
                ' only the company 012 branch uses it. IIf evaluates both parameter reads before
                ' choosing.
                Dim I_SalarioMinimoUmaAplica As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Capturado alone decides, so a capture with Cap1 = 0 sets the dues to zero rather
                ' than falling through to the formulas.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' VB's And binds tighter than Or, so this reads as (category "S" and nonzero
                    ' CuotaSindicalMonto and company outside 001, 002, 003, 004, 005, 006, 012) Or
                    ' (company 005 on a branch other than 005). The second part alone charges the
                    ' flat amount, whatever the category or the amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Category S workers arrive here when they belong to one of the seven
                        ' listed companies (and are not company 005 on another branch), or when
                        ' CuotaSindicalMonto is zero. In the latter case a company outside the
                        ' list matches none of the lines below.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' A 3% levy on paid days, skipped for worker types starting with "SM".
                            ' Example: SueldoDiario 400, DNOM 7 gives 400 × 0.03 × 7 = 84.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            ' Company 003's base also counts vacation and the DPEND days, and has
                            ' no worker-type exclusion. Example: 400 × 0.03 × (7 + 2 + 1) = 120.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ' Company 005 on branch 005 is left out of the flat-amount test above,
                            ' so it is charged once, at month end.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then .Item("58").Total = I_SalarioMinimoUmaAplica / 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012. A capture overrides; otherwise
    ''' the monthly target of 69 is split into charges of 34.5.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' At month end it charges whatever is missing to reach 69, based on
                            ' the monthly accumulator. Example: 34.5 already accumulated gives
                            ' 34.5; nothing accumulated gives 69. At 69 or more, the Else charges
                            ' 34.5.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            Else
                                .Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 58A with a monthly target of 5, charged 2.5 per period. Example: 2.5
    ''' accumulated at month end gives 5 − 2.5 = 2.5.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            Else
                                .Item("58B").Total = 2.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim I_SalarioMinimoUmaAplica As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ModificacionNomina As Double = I_SalarioMinimoUmaAplica * 2 * 1.2
                ' Reset first, so a worker who is neither captured nor category C ends with zero
                ' instead of a leftover value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' Cap1 is taken as an amount. Only when it is zero is Cap2 used, multiplied by
                    ' the Alimentos parameter; for example Cap2 = 5 and Alimentos = 30 gives 150.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' For category C the canteen deduction equals the sum of concepts 40 and 41,
                    ' so both totals must already be computed for this worker.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Recalculated on every call whether or not Capturado is set: Cap1 days of daily
                ' salary plus the amount in Cap2. Example: 400 × 3 + 500 = 1700; with both
                ' captures zero the total is zero.
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The usual capture-only rule: Total is assigned only when captured. Otherwise it is left as
    ''' it was, not reset to zero.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Falls back to a flat 5 only for category S workers of company 001 whose type is not exactly
    ''' "SMA". Everyone else keeps the prior Total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then .Item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The housing-insurance premium applies only while concept 56 has a nonzero total this period,
    ''' so 56 must run first; otherwise 66 is forced to zero.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        ' Takes the first nonzero capture. If all three are zero, Cap1, which is
                        ' then zero, is assigned, so the total is zero.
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
                        ' Spreads the bimonthly premium evenly across the bimester's periods. In
                        ' the last period it charges only the remainder. Example: premium 100 over
                        ' 4 periods gives 25 each; with 60 accumulated at bimester end it charges
                        ' 40. Once the accumulator reaches the premium it charges 0.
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
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only, as with concept 63: an uncaptured period leaves Total unchanged.
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Store discounts come only from capture; no formula fallback exists for this
                ' concept.
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only, like the other deductions from concept 63 onward that have no
                ' computed fallback.
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Last of the capture-only deductions; Cap1 is copied to Total only when Capturado is set.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MinetraLogic.CLS_PERIODO, ByVal mCONCEPTOS As MinetraLogic.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
