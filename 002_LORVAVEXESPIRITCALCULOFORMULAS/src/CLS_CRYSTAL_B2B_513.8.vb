' Computes the Total of a series of concept codes for one worker and one period, and writes each
' result back into the mCONCEPTOS collection instead of returning it. Each method reads its own
' concept's Capturado flag and its Cap1 to Cap3 captures, and in most of them a captured value
' wins over the rule-based amount. The rule-based amounts use worker fields (company, branch,
' category, type, daily wage), period flags, global parameters in gPARAMS02, and monthly or
' bimonthly accumulations held in mANUALES. Some methods read totals of other concepts (DVIG,
' DPEND, DAUS, 40, 41, 56 and DNOM), so those must be computed earlier in the same run. Errors
' raised inside a method are shown in a message box and swallowed, and that concept's Total stays
' as it was at the point of failure.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO
    ''' <summary>
    ''' Takes the first nonzero value of Cap1, Cap2 and Cap3, in that order, and does not look at
    ''' Capturado. For example, Cap1 = 0 and Cap2 = 250 give 250. When all three are zero, Total is
    ''' not reset and keeps whatever it held before.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                'Si Tiene Capturado La Cuota Mensual o el saldo del prestamo hacienda el total es lo capturado
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and not rethrown, so the calculation goes on
            ' with this concept's Total as it stood when the error occurred.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resolves concept 58 in three tiers. A capture wins first. Next, the workers selected by the
    ''' combined test below get the flat CuotaSindicalMonto. Last, the remaining category S workers
    ''' get 3% of the daily wage per counted day. Total is not cleared first, so a worker who falls
    ''' through every tier keeps the value already in the collection.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasImss As Double
        Dim mUMA As Double
        Try
            With mCONCEPTOS
                mUMA = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A capture takes priority even when Cap1 is zero. In that case Total becomes 0,
                ' and both the flat and the proportional amounts are skipped.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S, nonzero
                    ' CuotaSindicalMonto and company outside 001, 002, 003, 004, 006 and 012) Or
                    ' (company 005 and branch other than 005). A company 005 worker outside branch
                    ' 005 takes the flat amount through the second clause alone, with no category
                    ' or amount check.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And
                        mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or
                        mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                        ' The flat amount is charged per period as it stands, with no scaling by
                        ' the days counted.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' This branch is reached, for example, by a category S worker of company
                        ' 001. It is also reached by any category S worker when CuotaSindicalMonto
                        ' is zero, unless the company is 005 outside branch 005. Only category S
                        ' workers here get the proportional amount; the rest keep their earlier
                        ' Total.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' DVIG, DPEND and DAUS must already be totalled for this period.
                            ' Example: 15 + 0 - 1 = 14 days; at a daily wage of 300 the dues are
                            ' 300 * 0.03 * 14 = 126.
                            mDiasImss = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * mDiasImss
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58A is set only for category S workers of companies 009 and 012. Nothing is cleared
    ''' first, so every other worker keeps the Total already in the collection. Within that group a
    ''' capture wins; otherwise the month-end rule below applies.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        ' Only the innermost With is in effect, so unqualified members bind to the
                        ' worker; the collections and the period are named in full.
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    ' The capture is copied unchanged at any point in the month,
                                    ' without being compared to the monthly target of 69.
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' The monthly target is 69, charged as 34.5 per period. At
                                        ' month end the period charges only what the month still
                                        ' lacks. Example: 34.5 accumulated gives 69 - 34.5 = 34.5,
                                        ' and 0 accumulated gives the full 69. If the month has
                                        ' already reached 69, the period charges 0.
                                        If mPERIODO.IsMesFin Then
                                            ' The comparison is strictly less-than, so a month
                                            ' that already holds exactly 69 goes to the Else
                                            ' branch and is charged 0.
                                            If mANUALES.Item("58A").AcumuladoMensual < 69.0 Then
                                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                            Else
                                                ' Setting 0 explicitly once the target is reached
                                                ' keeps an earlier value in the collection from
                                                ' carrying into the month-end period.
                                                mCONCEPTOS.Item("58A").Total = 0
                                            End If
                                        Else
                                            ' Periods that are not the month end charge the flat
                                            ' 34.5 without looking at the month's accumulation.
                                            ' Only the month-end period adjusts against what has
                                            ' accumulated.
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
    ''' Works the same way as 58A, for concept 58B. It uses the same company 009 or 012 and category
    ''' S filter, a capture wins, and workers outside the filter keep their earlier Total.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' This follows the same month-end rule as 58A, with a
                                        ' monthly target of 5 and 2.5 per period.
                                        If mPERIODO.IsMesFin Then
                                            ' An accumulation of exactly 5 counts as complete, so
                                            ' the month-end period charges 0.
                                            If mANUALES.Item("58B").AcumuladoMensual < 5.0 Then
                                                ' Example: 2.5 accumulated gives 5 - 2.5 = 2.5, and
                                                ' 4 accumulated gives 5 - 4 = 1.
                                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                            Else
                                                mCONCEPTOS.Item("58B").Total = 0
                                            End If
                                        Else
                                            ' Outside the month end, the fixed 2.5 is charged
                                            ' whatever has already accumulated.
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

    ''' <summary>
    ''' Concept 59 is reset to 0, then filled either from a capture or, for category C workers, from
    ''' concepts 40 and 41. For captures, Cap1 is taken as an amount first; if it is zero, Cap2 is
    ''' scaled by the Alimentos parameter.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCaptura As Double
        Dim mUMA As Double
        Try
            With mCONCEPTOS
                mUMA = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mCaptura = mUMA * 2 * 1.2
                ' Total is cleared first, so a worker who is neither captured nor category C ends
                ' at 0, and so does a capture with both amounts zero.
                .Item("59").Total = 0
                ' A captured worker always takes this path, even with Cap1 and Cap2 both zero.
                ' That case ends at 0 and never falls back to the category C sum.
                If .Item("59").Capturado Then
                    ' When Cap1 and Cap2 are both nonzero, Cap1 wins and Cap2 is ignored.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is multiplied by the Alimentos parameter, for example 10 * 45 =
                        ' 450.
                        .Item("59").Total = (.Item("59").Cap2) * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Without a capture, a worker of any category other than C keeps the 0 set
                    ' above.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C with nothing captured is charged the sum of concepts 40 and
                        ' 41, so both must be calculated before this.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is cleared, then set from Cap1 when captured, or from the SeguroVidaSindicato
    ''' parameter for eligible workers. Unlike 58A and 58B, this amount has no month-end adjustment
    ''' and is charged in full on every call.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' This is cleared first, so only category S workers of company 005 branch 005 end
                ' with a nonzero amount unless one is captured.
                .Item("60A").Total = 0
                ' A capture with Cap1 zero leaves Total at 0, which overrides the parameter amount
                ' even for an eligible worker.
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    With mTRABAJADOR
                        If .CategoriaFactor.Trim = "S" Then
                            ' Both conditions must hold, so company 005 workers in any other
                            ' branch get nothing here. This is the opposite split from concept 58,
                            ' where company 005 workers outside branch 005 get the flat dues.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = (gPARAMS02.SeguroVidaSindicato)
                            End If
                        End If
                    End With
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
                    ' There is no Capturado check here, so this always overwrites Total: the daily
                    ' wage times Cap1 days plus the fixed amount Cap2. Example: 300 * 2 + 500 =
                    ' 1100. With both captures zero it is 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This only copies Cap1 when the concept is captured. Otherwise Total is not reset and keeps
    ''' any earlier value. The capture-only deductions below follow the same shape.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The copy happens whenever Capturado is set, so a captured Cap1 of zero clears
                ' Total.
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
                ' Only Cap1 is copied. Cap2 and Cap3 have no effect on concept 65.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture wins. Otherwise, only category S workers of company 001 whose type is not SMA get
    ''' the flat 5.0. Nothing is cleared first, so every other worker keeps the Total already held.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    With mTRABAJADOR
                        ' Worker type "SMA" is left out of the flat 5.0 charge even when it is
                        ' category S in company 001.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            ' The 5.0 is a fixed amount per period. It does not depend on days
                            ' worked or on the month end.
                            mCONCEPTOS.Item("65A").Total = 5.0
                        End If
                    End With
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

    ''' <summary>
    ''' Concept 66 spreads the PolizaSeguroInfonavit amount over the bimester, but only while
    ''' concept 56 has a nonzero total. Captures are tried in the order Cap1, Cap2, Cap3. Every path
    ''' ends by writing Total, so no earlier value survives this method.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' The housing insurance is charged only when concept 56 has a total,
                            ' so 56 must be computed before this runs.
                            If (mCONCEPTOS.Item("56").Total <> 0) Then
                                If mCONCEPTOS.Item("66").Capturado Then
                                    ' The first nonzero capture wins. For example, Cap1 = 0 and
                                    ' Cap2 = 12 give 12.
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' Captured with Cap1, Cap2 and Cap3 all zero gives 0, so a
                                        ' capture with no amount stops the policy charge for the
                                        ' period.
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' The innermost With is mANUALES, so this .Item reads the
                                    ' annual accumulation, not this period's concept.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' Outside the bimester end each period charges an equal
                                        ' share, and the bimester end charges whatever is left.
                                        ' Example: a policy of 15 over 4 periods gives 3.75 each,
                                        ' and the last period charges 15 - 11.25 = 3.75.
                                        If mPERIODO.IsBimestreFin Then
                                            ' If an earlier period of the bimester charged less,
                                            ' the final period makes up the difference. For
                                            ' example, with 7.5 accumulated against a policy of
                                            ' 15, this period charges 7.5.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        Else
                                            ' Each period before the bimester end charges the same
                                            ' share whatever has accumulated, so the final period
                                            ' is the one that settles the total against the
                                            ' policy.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        ' Once the bimester accumulation has reached the policy,
                                        ' nothing more is charged, even at the bimester end.
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                ' Without a concept 56 total, the charge is 0 even when 66 is
                                ' captured, because this test runs before the capture check.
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
    ''' From here through concept 75, each method repeats the capture-only copy under its own
    ''' concept key. The key is written twice in each method, and both must match so that the flag
    ''' and the amount belong to the same concept.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 77 applies to worker types that begin with SM. A capture wins; otherwise company 001
    ''' or 002 pays 5% of the daily wage per DNOM day and company 004 pays a fixed 284. Nothing is
    ''' cleared first, so any other worker keeps the Total already held.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A capture wins for every worker, whatever the worker's type or company.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Any worker type starting with "SM" matches here, including "SMA".
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            ' Companies other than 001, 002 and 004 leave Total untouched.
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' This is 5% of the daily wage times the DNOM days, for example
                                ' 400 * 0.05 * 15 = 300. DNOM must be computed first.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' This test is separate from the 001/002 test above, but a company
                            ' code can match only one of them, so at most one assignment runs. The
                            ' 284 is fixed and uses neither DNOM nor the wage.
                            If .ClaveCompania.Trim = "004" Then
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
    ''' <summary>
    ''' Concept 78 follows the capture-only copy. With no capture there is no computed fallback, and
    ''' the earlier Total stays.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 79 ends the series with the same capture-only copy, and its result depends only on
    ''' the concept's Capturado flag and Cap1.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

End Class
