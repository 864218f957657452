' Computes one worker's deduction amounts for the current payroll period, with each method filling
' the Total of one concept in the shared concepts collection. Most methods use a manually captured
' amount (Cap1, Cap2 or Cap3, usually gated by Capturado). Otherwise they apply rules keyed on the
' worker's category, company, branch and worker type, on whether the period opens or closes a
' month or bimester, and on monthly or bimonthly accumulations read from mANUALES. Some rules read
' Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be computed first. Each
' method catches its own exceptions and only shows them in a message box.
#Region "IMPORTACIONES"
Imports MINETRA_CORE.MODULES
Imports MINETRA_LOGIC.MODULES
Imports PROCNOM_CORE.MODULES
Imports PROCNOM_LOGIC
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODULES
#End Region

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "MOVIMIENTOS TRANSITORIOS"

    ''' <summary>
    ''' Takes the first nonzero captured amount in the order Cap1, Cap2, Cap3. If all three are
    ''' zero, the Total is not touched and keeps whatever it already held. Example: Cap1 0, Cap2 120
    ''' and Cap3 80 give 120.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            ' The exception is not rethrown, so the caller cannot tell that this concept failed;
            ' any Total not yet assigned keeps its previous value.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule to concept 56C. The annual, balance and overtime
    ''' collections are accepted but not read here.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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

    ''' <summary>
    ''' cuota sindical curpo vigilancia   mensual 12 /2 por ciento del sf
    ''' General 0.03 proporcinal al total de dias trabajados (2 el 1 y 3 el resto)
    ''' 3 %  sf diario del fa
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured amount wins outright. Otherwise only category S workers get a fee, and for
        ' them each matching company check overwrites the previous one, so the last match decides.
        ' Workers outside category S, and S workers matching no rule, keep the Total the concept
        ' already had.
        Try
            ' Delegada is the daily UMA when concept 58 has AplicaUma = "SI", and the daily
            ' minimum wage otherwise. It is only used by the company 012 rule below.
            With mCONCEPTOS
                'Cuotas SM
                Dim Delegada As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Only Cap1 is taken when captured; Cap2 and Cap3 are ignored for this concept.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' This reads as category S and nonzero flat amount, and either a company
                    ' outside the listed ones or company 005 outside branch 005. Only then
                    ' is the flat amount applied.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And
                        gPARAMS02.CuotaSindicalMonto <> 0 And
                        ((mTRABAJADOR.ClaveCompania.Trim() <> "001" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "002" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "003" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "004" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "005" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "006" And
                         mTRABAJADOR.ClaveCompania.Trim() <> "012") Or (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005")) Then

                        ' This flat amount is charged in every period, with no check on month
                        ' start or end, unlike the 004 and 005/005 rules below.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Reached when the flat-amount test fails: the worker is not category S,
                        ' the flat amount is zero, or the company is one of the listed codes (005
                        ' only with branch 005). With a zero flat amount, companies outside the
                        ' list reach here, but no rule below matches them.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                            'Curpo de vigilancia - tipo 1
                            If mTRABAJADOR.ClaveCompania.Trim() = "001" And Not Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                                ' Mid(...,1,2) excludes every worker type beginning with "SM".
                                ' Example: a daily wage of 200 and 15 DNOM days give 200 × 0.03 ×
                                ' 15 = 90.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                            End If

                            'tipo 3
                            If mTRABAJADOR.ClaveCompania.Trim() = "002" And Not Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                                ' Same form at 2 percent: a daily wage of 200 and 15 days give 60.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                            End If

                            'tipo 5
                            If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                                ' Adds the DNOM, DVAC and DPEND days and applies no worker-type
                                ' exclusion. Example: a wage of 200 with 10, 3 and 2 days gives
                                ' 200 × 0.03 × 15 = 90.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If

                            ' Company 004, excluding type SMA, pays the flat amount in the period
                            ' that opens the month.
                            If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                            End If

                            'tipo 2
                            If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto)
                            End If

                            ' Company 005, branch 005, pays the flat amount only in the month's
                            ' closing period. In other periods the Total is left unchanged.
                            If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            'tipo 7
                            If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                                ' Company 006 pays 2 percent of the daily wage times DNOM days,
                                ' with no worker-type exclusion.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                                ' Half the daily reference chosen above is charged in every
                                ' period. Example: a reference of 100 gives 50.
                                .Item("58").Total = Delegada / 2
                            End If

                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only companies 009 and 012 in category S are handled; every other worker keeps
                ' the existing 58A Total.
                If mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' The monthly cap is 69, charged 34.5 per period up to it. In the closing
                            ' period it charges whatever is missing to reach 69. Example: 34.5
                            ' accumulated gives 34.5; nothing accumulated gives 69.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            Else
                                ' Outside the closing period, each period takes up to 34.5 of what
                                ' remains. Math.Max keeps the result at zero once the month
                                ' already holds 69 or more. Example: 50 accumulated gives
                                ' Min(34.5, 19) = 19.
                                .Item("58A").Total = Math.Max(0, Math.Min(34.5, 69 - mANUALES.Item("58A").AcumuladoMensual))
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the 58A logic for the same companies and category, with a monthly target of 5
    ''' charged at 2.5 per period.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' The closing period charges whatever is missing to reach 5. Example:
                            ' 2.5 accumulated gives 2.5; nothing accumulated gives 5.
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            Else
                                ' Other periods take up to 2.5 and never go negative. Example: 4
                                ' accumulated gives Min(2.5, 1) = 1; 6 accumulated gives 0.
                                .Item("58B").Total = Math.Max(0, Math.Min(2.5, 5 - mANUALES.Item("58B").AcumuladoMensual))
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Delegada As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ONCE As Double = Delegada * 2 * 1.2
                ' The reset makes a worker who is neither captured nor in category C end with 0
                ' rather than a leftover value.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' A captured Cap2 is multiplied by gPARAMS02.Alimentos. Example: Cap2 of
                        ' 10 with Alimentos of 25 gives 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        ' For category C, this deduction equals the sum of the Totals of concepts
                        ' 40 and 41, which must already be computed for this period.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The reset leaves 0 for every worker not matched below.
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" Then
                            ' When nothing is captured, only category S at company 005, branch 005
                            ' is charged gPARAMS02.SeguroVidaSindicato.
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Runs every time without checking Capturado. Cap1 multiplies the daily wage and
                ' Cap2 is added on top. Example: a daily wage of 300, Cap1 of 2 and Cap2 of 100
                ' give 700.
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like most methods below, it copies Cap1 only when captured. When not captured, the Total is
    ''' left as it was rather than reset to zero.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' When nothing is captured, company 001 category S workers other than type SMA
                    ' are charged a fixed 5.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And
                       mTRABAJADOR.ClaveCompania.Trim() = "001" And
                       Not mTRABAJADOR.TipoTrabajador.Trim() = "SMA" Then

                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Charged only when concept 56 already has a nonzero Total for this period, so 56
                ' must be calculated before 66. Otherwise 66 is forced to 0.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' With all three captured amounts zero, Cap1 is used, which gives 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        'SEGURO VIVIENDA
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                ' The closing period charges exactly the remainder. Example: a
                                ' policy of 30 with 22.5 accumulated gives 7.5.
                                .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral)
                            Else
                                ' Other periods each charge an equal share. Example: a policy of
                                ' 30 over 4 periods gives 7.5.
                                .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre)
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only pattern, testing Capturado directly instead of comparing it
                ' with True.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only again: without Capturado, the Total keeps whatever value it had before this
    ''' call.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' The message text names the method, so a user can tell which concept failed when several
    ''' errors appear during one calculation.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

End Class
