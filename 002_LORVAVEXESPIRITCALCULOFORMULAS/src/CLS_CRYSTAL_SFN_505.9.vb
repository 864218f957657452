' Computes payroll deduction concepts for one worker and one period, writing each result into the
' concept's Total inside mCONCEPTOS rather than returning a value. Most functions follow one
' pattern: when Capturado is set, a captured amount wins. Otherwise a rule picks the charge from
' the worker's category, company, branch and type, the period flags, and the global parameters in
' gPARAMS02. Some rules read the Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so
' those must already be computed for the period. Some functions reset Total to zero first, while
' others leave it untouched when no rule matches, so a prior value can survive.
#Region "Imports"

Imports ESPIRIT
Imports LORVAVEX.ESPIRIT.FORMULAS

Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports MinetraLogic
Imports MinetraLogic.MinetraFunciones


Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.TABLAS

#End Region

Partial Public Class CLS_CRYSTAL_SFN_505 : Implements I_FORMULARIO

#Region "Formulas del BMF"

    '56A AJUSTE INFONAVIT
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 becomes the Total, checked in that
                ' order. With Cap1 = 0, Cap2 = 150 and Cap3 = 80 the Total is 150. When all three
                ' are zero no branch runs, and Total keeps whatever it held before the call.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            ' The exception text is shown with the function name and then swallowed, so the caller
            ' carries on and this concept's Total stays as it was when the failure happened.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    '56C COMPLEMENTO INFONAVIT
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same first-non-zero rule as concept 56A, applied to 56C; all-zero captures leave
                ' Total untouched.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf (.Item("56C").Cap2 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf (.Item("56C").Cap3 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    '58  CUOTA SINDICAL 
    Function d_58_CUOTA_SINDICAL_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When the concept's AplicaUma flag is "SI" the ceiling is the daily UMA,
                ' otherwise the minimum wage; the value feeds only the company 012 rule below.
                Dim TopeUMASindical As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '' 200510 se agrega UMA

                ' A captured amount overrides every company rule and is copied from Cap1 as is.
                If .Item("58").Capturado Then

                    .Item("58").Total = .Item("58").Cap1

                Else

                    ' And binds tighter than Or, so this reads as (category S, a non-zero
                    ' union amount, and a company outside 001, 002, 003, 004, 005, 006 and 012) or
                    ' (company 005 outside branch 005). The second clause needs neither
                    ' category S nor a non-zero amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                    Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        ' The flat union fee from the global parameters; when this branch applies,
                        ' none of the per-company rules below is tried.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    Else
                        ' Category S reaches the rules below at companies 001 to 006 or 012 (005
                        ' only at branch 005), or at any company when the flat fee is zero. Each
                        ' If is independent and none resets Total, so a worker matching none keeps
                        ' the prior Total.
                        If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                            ' Company 001 charges 3% of the daily salary per payroll day and skips
                            ' worker types beginning with "SM". With SueldoDiario 400 and DNOM 7
                            ' the fee is 400 × 0.03 × 7 = 84.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then '200403
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                            End If
                            ' Company 002 uses the same per-day formula at 2%, with the same
                            ' exclusion of types beginning with "SM".
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then '200403
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                            End If
                            ' Company 003 charges 3% over payroll, vacation and DPEND days
                            ' together, with no worker-type exclusion: 400 × 0.03 × (7 + 2 + 1) =
                            ' 120.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If
                            ' Company 004, except type SMA, is charged the flat fee in the
                            ' month-start period.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' At month end company 004 is charged only if nothing has been
                            ' accumulated for concept 58 this month, so a month whose start period
                            ' already charged it is not charged again.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Company 005 at branch 005 pays the flat fee only in the month-end
                            ' period; other branches of 005 were handled by the compound condition
                            ' above.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Company 006 uses the 2% per-day formula with no worker-type
                            ' exclusion.
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                            End If

                            ' Company 012 pays half the ceiling chosen above; a daily ceiling of
                            ' 100 gives 50.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                .Item("58").Total = (TopeUMASindical) / 2
                            End If

                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    '58A SEGURO VIDA CROC
    Function d_58A_SEGURO_VIDA_CROC_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Applies only to category S workers at companies 009 and 012. Leading-dot members resolve
        ' against the innermost With, the worker, and the collections are indexed through their
        ' default property.
        Try

            With mCONCEPTOS
                With mANUALES

                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS("58A").Capturado Then
                                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                                    Else
                                        ' At month end the charge tops the month up to 69: with
                                        ' 34.5 already accumulated it charges 34.5, and with
                                        ' nothing accumulated it charges the full 69. Any other
                                        ' period, or a month end where 69 is already reached,
                                        ' charges 34.5.
                                        If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS("58A").Total = 34.5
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

    '58B OTROS DESCUENTOS SINDICAL
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES

                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    ' Same scheme as concept 58A, with a monthly target of 5 and a
                                    ' per-period charge of 2.5. At month end, 2.5 already
                                    ' accumulated gives a charge of 2.5, and nothing accumulated
                                    ' gives 5.
                                    If mCONCEPTOS("58B").Capturado Then
                                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                                    Else
                                        If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS("58B").Total = 2.5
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

    ' 59 Comedor empleado
    Function d_59_COMEDOREMPLEADOS_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            )
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO


                        '--------[HORA EXTRA AL DOBLE]-----------

                        Dim TopeUMADespensa As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '' 200514 se agrega UMA
                        Dim HrasExt1 As Double = TopeUMADespensa * 2 * 1.2


                        ' Resetting first means a worker who is not captured and is outside
                        ' category C ends at zero instead of a stale Total.
                        mCONCEPTOS.Item("59").Total = 0


                        '300416
                        If mCONCEPTOS.Item("59").Capturado Then
                            ' For a captured concept, a non-zero Cap1 is taken as an amount.
                            ' Otherwise Cap2 is multiplied by the global Alimentos rate, so Cap2 =
                            ' 10 and Alimentos = 25 give 250; both zero give zero.
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1

                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos

                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Category C workers who were not captured are charged the sum of the
                            ' Totals of concepts 40 and 41, which must already be computed for
                            ' this period.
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

    '60A SEGURO DE VIDA
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Reset so that any worker not matching the rules below ends at zero.
                    mCONCEPTOS.Item("60A").Total = 0

                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Only category S workers at company 005, branch 005, get the
                        ' life-insurance amount from the global parameters.
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then '200107
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato '200604
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    '61 ANTICIPO DE SUELDO 0.35*0.41 5/1/1998
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Recomputed on every call with no Capturado check. Cap1 scales the daily
                    ' salary and Cap2 is added as is, so SueldoDiario 400, Cap1 3 and Cap2 100
                    ' give 1300; both captures at zero give zero.
                    mCONCEPTOS.Item("61").Total = .SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    '63 PRES CAJA AHORRO 11.25%
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Only a captured amount sets this Total; when not captured, the concept keeps
                ' whatever Total it had.
                If .Item("63").Capturado Then
                    '200407
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    '65 OTRAS DEDUCCIONES
    Function d_65_OTRAS_DEDUCCIONES_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the captured Cap1; a concept that is not captured is left unchanged
                ' rather than zeroed.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '65A Gastos Funerales 00 200509
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' A captured amount wins. Otherwise category S workers at company 001, except
                    ' type SMA, are charged a fixed 5, and everyone else keeps the prior Total.
                    If mCONCEPTOS.Item("65A").Capturado Then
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

    '65B Anticipos Caja Chica 00
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept: Total takes Cap1 when Capturado is set and is otherwise
                ' not touched.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    '65C Descuento por uso TELCEL D04
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only copy, for concept 65C.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    '65F  Reposicion de tarjeta 00
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only copy, for concept 65F; without a capture the prior Total
                ' stands.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    '66 SEGURO VIVIENDA 9627
    'SEGURO VIVIENDA 9627 60% 40% CAJA, INTERESES 3 FORMULAS 
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            ' Housing insurance applies only when concept 56 already has a
                            ' non-zero Total for this period, so 56 must be computed first;
                            ' otherwise the charge is zero.
                            If mCONCEPTOS.Item("56").Total <> 0 Then

                                If mCONCEPTOS.Item("66").Capturado Then '-------[PUEDE CAPTURARSE]-------
                                    ' Captured values use the first non-zero of Cap1, Cap2 and
                                    ' Cap3; when all are zero, the final Else copies Cap1, which
                                    ' is then zero.
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1

                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2

                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If

                                Else    '-------[C01/08]-------

                                    ' Inside the innermost With the leading dot resolves to the
                                    ' annual collection, so this compares the bimonthly
                                    ' accumulation of concept 66 with the policy amount from the
                                    ' global parameters.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                        ' The policy is spread evenly and the last period of the
                                        ' bimester charges the remainder. A policy of 300 over 4
                                        ' periods gives 75 each, and at bimester end with 200
                                        ' accumulated the charge is 100. Once the accumulation
                                        ' reaches the policy the charge is zero.
                                        If mPERIODO.IsBimestreFin Then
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

    '67 HABITACION
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and the Total is otherwise left as
                ' it was.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function


    '68 RESPONSABILIDADES
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured; there is no computed fallback.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    '68A Descuento dentista
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and otherwise the prior Total
                ' stands.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    '69DESCUENTOS POR TIENDA DEPARTAMENTAL, GASOLINA ETC
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and nothing is written otherwise.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    '70 SEGURO AUTOMOVIL
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured; there is no reset to zero.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    '71D Descuento por calzado
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and otherwise the Total is
                ' untouched.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    '72  Funcionarios y Empleados
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, with no computed fallback.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    '73 Cuota de reposicion de equipo
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and otherwise the prior Total
                ' stands.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    '74 Uniformes
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured, and nothing is written otherwise.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    '75 Descuentos comedor
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 is copied when captured; a concept that is not captured keeps
                ' its earlier Total.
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
