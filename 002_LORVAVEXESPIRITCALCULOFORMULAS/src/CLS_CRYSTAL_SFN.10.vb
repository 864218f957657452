' Computes payroll deduction concepts for one worker and one period. Each method reads the concept
' collection mCONCEPTOS and writes the Total of one keyed concept back into it. Most methods copy
' a captured amount (Cap1) when Capturado is set. The rest derive the amount from the worker's
' category, company and branch keys, the period's month or bimester boundaries, parameters in
' gPARAMS02, and accumulated totals in mANUALES. Several read totals of other concepts (DNOM,
' DVAC, DPEND, 40, 41, 56), so they must run after those are calculated. Methods return no value,
' and each catches its own exceptions, so a failure stops only that concept's calculation.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_ACUMULACION
Imports LORVAVEX.ESPIRIT.MOD_CONECCION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCEDIMIENTOS
Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 for concept 56A, in that order, without checking
    ''' Capturado. For example, Cap1 0, Cap2 120 and Cap3 80 give 120. When all three are zero Total
    ''' is not written and keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            ' The handler only reports the error. The method still returns normally, and the
            ' caller goes on with its next step.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero selection as 56A to concept 56C. With all three captures at
    ''' zero, Total is left unchanged.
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
            ' The message text names p_56C_ComplementoInfonavit, so searching for the d_ method
            ' name alone will not find reports raised here.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins. Otherwise, category S workers get either the flat CuotaSindicalMonto
    ''' or a company-specific formula. Total is not reset first, so when no branch applies it keeps
    ''' its previous value.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            ' IIf evaluates both arguments before choosing. AplicaUma "SI" selects
                            ' UMA_Diario; any other value selects SalarioMinimoDf. Only the
                            ' company 012 branch below uses this value.
                            Dim vMONTO_UMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mCONCEPTOS.Item("58").Capturado = True Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                ' In VB, And binds tighter than Or. This condition therefore reads
                                ' as (category S, nonzero CuotaSindicalMonto, company not
                                ' 001/002/003/004/006/012) Or (company 005 and branch not 005).
                                ' The second group stands alone, so company 005 outside branch 005
                                ' gets CuotaSindicalMonto even when the category is not S. Company
                                ' 005 in branch 005 falls through to the else path.
                                If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And (mTRABAJADOR.ClaveCompania.Trim <> "001") And (mTRABAJADOR.ClaveCompania.Trim <> "002") And (mTRABAJADOR.ClaveCompania.Trim <> "003") And (mTRABAJADOR.ClaveCompania.Trim <> "004") And (mTRABAJADOR.ClaveCompania.Trim <> "006") And (mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                Else
                                    ' The checks below are separate Ifs, not ElseIf. Each writes
                                    ' only for its own company. A category S worker matching none
                                    ' of them leaves Total untouched.
                                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                                        ' Mid(...,1,2) compares only the first two characters, so
                                        ' any type starting with SM is excluded. Example:
                                        ' SueldoDiario 300 and a DNOM total of 7 give 300 * 0.03 *
                                        ' 7 = 63.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "001") And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        ' Same basis as company 001 but at 2%. With the same 300
                                        ' and 7 this gives 42.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "002") And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                                            ' Company 003 applies 3% over the combined days of
                                            ' DNOM, DVAC and DPEND. For example, 300 daily with 7,
                                            ' 2 and 1 days gives 300 * 0.03 * 10 = 90. All three
                                            ' concepts must already hold their totals.
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                        End If
                                        ' Company 004 excludes only the exact type SMA, unlike the
                                        ' two-character check above. It charges the flat amount in
                                        ' the period that opens the month.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio = True) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        ' In the month-end period, company 004 is charged only
                                        ' when the monthly accumulation of concept 58 in mANUALES
                                        ' is still zero. A period that is both start and end
                                        ' satisfies both checks and gets the same amount.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        ' Company 005 branch 005, which the first condition leaves
                                        ' out, is charged the flat amount only in the month-end
                                        ' period.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim = "005") And (mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "006") Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "012") Then
                                            mCONCEPTOS.Item("58").Total = vMONTO_UMA / 2
                                        End If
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
    ''' Applies only to companies 009 and 012 with category S; all others leave Total untouched.
    ''' Without a capture, it charges 34.5 per period and tops up at month end so the month reaches
    ''' 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        ' The innermost With is mTRABAJADOR, so the leading-dot members below
                        ' refer to the worker, not to the collections.
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim = "S") Then
                                    If (mCONCEPTOS.Item("58A").Capturado = True) Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Example: at month end with 34.5 already accumulated, 69
                                        ' - 34.5 = 34.5; with 50 accumulated, 19. If the month has
                                        ' already reached 69 or more, this test fails and the else
                                        ' branch still sets 34.5.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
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
    ''' Same shape as 58A for concept 58B, with 2.5 per period and a monthly target of 5. It is
    ''' limited to companies 009 and 012 in category S.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim = "S") Then
                                    If mCONCEPTOS.Item("58B").Capturado = True Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' Example: at month end with 2.5 accumulated the charge is
                                        ' 2.5; with 4 accumulated it is 1. Outside month end, or
                                        ' once 5 is reached, the else branch sets 2.5.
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
                        ' Uses the same UMA-or-minimum selection as concept 58, then doubles it
                        ' (100 becomes 200) and adds 20% (200 becomes 240).
                        Dim vMONTO_UMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mDOBLE_UMA As Double = vMONTO_UMA * 2
                        Dim mDOBLE_UMA_MAS_20_PORCIENTO As Double = mDOBLE_UMA * 1.2

                        ' Resetting first means an uncaptured worker outside category C ends with
                        ' zero rather than a value from an earlier calculation.
                        mCONCEPTOS.Item("59").Total = 0
                        If mCONCEPTOS.Item("59").Capturado = True Then
                            ' Cap1 is taken as a direct amount and wins. Cap2 is multiplied by
                            ' gPARAMS02.Alimentos, so Cap2 10 with Alimentos 25 gives 250. When
                            ' both are zero, Total stays 0.
                            If (mCONCEPTOS.Item("59").Cap1 <> 0) Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf (mCONCEPTOS.Item("59").Cap2 <> 0) Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else

                            ' Category C workers are charged the combined totals of concepts 40
                            ' and 41, which must be computed earlier in the same run. For example,
                            ' 120 + 80 gives 200.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("59").Total = (mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total)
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
                    ' Zeroed first, so everyone who is not captured and not in category S, company
                    ' 005, branch 005 ends at 0.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Inside With mTRABAJADOR, the dot members refer to the worker. The amount
                        ' is the fixed SeguroVidaSindicato parameter.
                        If (.CategoriaFactor.Trim = "S") Then
                            If (.ClaveCompania.Trim = "005") And (.ClaveSucursal.Trim = "005") Then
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

    ''' <summary>
    ''' Always recomputes, with no Capturado check: daily salary times Cap1, plus Cap2. For example,
    ''' SueldoDiario 400, Cap1 2 and Cap2 150 give 950; both captures at zero give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_D As CLS_COLLECTION_CONCEPTOS
            With mTRABAJADOR
                mCONCEPTOS_D = mCONCEPTOS
                mCONCEPTOS_D.Item("61").Total = .SueldoDiario * mCONCEPTOS_D.Item("61").Cap1 + mCONCEPTOS_D.Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount pattern shared by the simple deductions that follow. When Capturado is True,
    ''' Total takes Cap1. Otherwise Total is not written and keeps its earlier value; concepts 59
    ''' and 60A differ because they reset to zero first.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-amount copy for concept 65. There is no computed fallback.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' A captured amount wins. Otherwise a fixed 5 applies to category S workers of company 001
    ''' whose type is not exactly SMA. Any other worker's Total is left unchanged.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado = True Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        If (.CategoriaFactor.Trim = "S") And (.ClaveCompania.Trim = "001") And (.TipoTrabajador.Trim <> "SMA") Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 65B.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-amount copy for concept 65C.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-amount copy for concept 65F.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 already has a nonzero total in this period, so 56
    ''' must be computed first. Otherwise Total is set to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                ' On the captured path, Total takes the first nonzero of Cap1
                                ' through Cap3. When all are zero it falls back to Cap1, which is
                                ' then zero, so Total becomes 0.
                                If (mCONCEPTOS.Item("66").Capturado = True) Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' The innermost With is mANUALES, so .Item here reads the
                                    ' annual collection's bimestral accumulation of 66. That
                                    ' accumulation is compared with PolizaSeguroInfonavit.
                                    If (.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                                        ' Example: with a policy of 100 and 60 accumulated, the
                                        ' bimester-end period charges the remaining 40. Other
                                        ' periods charge an even share, e.g. 100 / 4 periods = 25.
                                        ' Once the accumulation reaches the policy amount, the
                                        ' charge is 0.
                                        If (mPERIODO.IsBimestreFin = True) Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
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

    ''' <summary>
    ''' Captured-amount copy for concept 67.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 68.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 68A.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 69.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 70.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 71D.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 72.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 73.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 74.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount copy for concept 75. Like the others of this form, when nothing is captured
    ''' the Total is not reset here.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
