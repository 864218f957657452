' Computes payroll deductions for one worker in one period by writing each concept's Total into
' the concepts collection passed in, looked up by concept code. Each method first honors amounts
' captured by hand (Capturado with Cap1, Cap2, Cap3). Otherwise it derives a value from the
' worker's category, company, branch and type, the period's month or bimester position, and global
' parameters in gPARAMS02. Month-end and bimester-end rules subtract what mANUALES reports as
' already accumulated, so a fixed monthly or bimestral amount is spread over the periods. Several
' rules read totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be computed
' before these methods run. Each method catches its own exceptions, shows them in a message box
' and returns Nothing, so one failing concept does not stop the others.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore
Imports Minetra.TextFiles.Text

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO


#Region "ANTICIPO ENERO 2022"


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, in that order, as the total; for example
    ''' Cap1 = 0, Cap2 = 150, Cap3 = 80 gives 150. When all three are zero the Total is not reset
    ''' and keeps whatever it held before.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            ' Errors are only shown to the user and nothing is rethrown, so the caller cannot tell
            ' that this concept was skipped.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule as 56A, applied to concept 56C; the annual, balance and overtime
    ''' collections are accepted but not read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            ' The message is labeled p_56C_ComplementoInfonavit, so search for that text when
            ' tracing this method's errors.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58. A captured value always wins; otherwise only workers of category "S" get an
    ''' automatic amount, either the flat CuotaSindicalMonto or a per-company formula, and any other
    ''' case leaves Total unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pperiodo As CLS_PERIODO = mPERIODO
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim pmanuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' Chooses the daily UMA when the concept's AplicaUma is "SI" and the DF minimum
                ' wage otherwise; IIf evaluates both conversions before choosing. Only the company
                ' 012 rule below uses this value.
                Dim UMA As Double = IIf(.Item("58").AplicaUma = "SI", CType(gPARAMS02.UMA_Diario, Double), CType(gPARAMS02.SalarioMinimoDf, Double))
                ' Capturado decides, not Cap1's value: a captured zero yields a Total of 0.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' This reads as (category S, non-zero flat amount) And (company outside
                    ' the listed six and 005, Or company 005 in a branch other than 005).
                    ' Company 005 in branch 005 falls through to its month-end rule below.
                    If ((ptrabajador.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0) And
                        (((ptrabajador.ClaveCompania.Trim <> "001") And (ptrabajador.ClaveCompania.Trim <> "002") And (ptrabajador.ClaveCompania.Trim <> "003") And
                            (ptrabajador.ClaveCompania.Trim <> "004") And (ptrabajador.ClaveCompania.Trim <> "006") And (ptrabajador.ClaveCompania.Trim <> "012") And (ptrabajador.ClaveCompania.Trim <> "005")) Or
                                ((ptrabajador.ClaveCompania.Trim = "005" And ptrabajador.ClaveSucursal.Trim <> "005"))) Then
                        ' The flat amount is charged in every period for these workers, with no
                        ' check of month position or of the month's accumulated amount. When
                        ' CuotaSindicalMonto is zero this branch is never taken, and a category S
                        ' worker of an unlisted company then matches none of the rules below.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' The company tests are disjoint except for 004, whose two rules write the
                        ' same amount, so at most one distinct value is assigned; when none
                        ' matches, Total keeps its prior value.
                        If ptrabajador.CategoriaFactor.Trim = "S" Then
                            If ptrabajador.ClaveCompania.Trim = "001" And Mid(ptrabajador.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                ' 3% of the daily salary for each day in DNOM, skipping any worker
                                ' type whose first two characters are "SM"; for example
                                ' SueldoDiario 400 and DNOM 15 give 400 * 0.03 * 15 = 180.
                                .Item("58").Total = ptrabajador.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            ' Same as company 001 but at 2%: SueldoDiario 400 and DNOM 15 give 400
                            ' * 0.02 * 15 = 120.
                            If ptrabajador.ClaveCompania.Trim = "002" And Mid(ptrabajador.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = ptrabajador.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            ' Company 003 also counts DVAC and DPEND days and excludes no worker
                            ' type; with SueldoDiario 400, DNOM 12, DVAC 2 and DPEND 1 the result
                            ' is 400 * 0.03 * 15 = 180.
                            If ptrabajador.ClaveCompania.Trim = "003" Then .Item("58").Total = ptrabajador.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            ' Unlike 001 and 002, company 004 excludes only the exact trimmed type
                            ' "SMA", and charges the flat amount in the period that starts the
                            ' month.
                            If ptrabajador.ClaveCompania.Trim = "004" And ptrabajador.TipoTrabajador.Trim <> "SMA" And pperiodo.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' At month end the flat amount is charged only if mANUALES shows
                            ' nothing accumulated for 58 this month, so a worker missed at month
                            ' start still pays once.
                            If ptrabajador.ClaveCompania.Trim = "004" And ptrabajador.TipoTrabajador.Trim <> "SMA" And pmanuales.Item("58").AcumuladoMensual = 0 And pperiodo.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Company 005 in branch 005 pays the flat amount only in the month-end
                            ' period, without checking what was already accumulated.
                            If ptrabajador.ClaveCompania.Trim = "005" And ptrabajador.ClaveSucursal.Trim = "005" And pperiodo.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            ' Company 006 uses 2% of the daily salary over DNOM days, with no
                            ' worker-type exclusion.
                            If ptrabajador.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = ptrabajador.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            ' Half of the UMA value chosen above, charged in every period; with a
                            ' value of 100 the Total is 50.
                            If ptrabajador.ClaveCompania.Trim = "012" Then 'medio uma
                                .Item("58").Total = UMA / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only category "S" workers of companies 009 and 012 are handled, and all others keep their
    ''' prior Total. A monthly 69 is split so non-final periods charge half and the month-end period
    ''' charges whatever remains.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pmanuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pperiodo As CLS_PERIODO = mPERIODO
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If ptrabajador.ClaveCompania.Trim = "009" Or ptrabajador.ClaveCompania.Trim = "012" Then
                    If ptrabajador.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If pperiodo.IsMesFin Then
                                ' Remainder of the monthly 69: with 34.5 already accumulated this
                                ' gives 34.5, and Math.Max turns an accumulation above 69 into 0
                                ' instead of a negative deduction.
                                .Item("58A").Total = Math.Max(69 - pmanuales.Item("58A").AcumuladoMensual, 0)
                            Else
                                ' Floating-point division, so 34.5. In a month with more than two
                                ' periods, if AcumuladoMensual holds the earlier charges, the
                                ' month-end period finds 69 already reached and charges 0.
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

    ''' <summary>
    ''' Same scheme as 58A for concept 58B with a monthly cap of 5, limited to category "S" workers
    ''' of companies 009 and 012.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim pmanuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pperiodo As CLS_PERIODO = mPERIODO
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If ptrabajador.ClaveCompania.Trim = "009" Or ptrabajador.ClaveCompania.Trim = "012" Then
                    If ptrabajador.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If pperiodo.IsMesFin Then
                                .Item("58B").Total = Math.Max(5 - pmanuales.Item("58B").AcumuladoMensual, 0)
                            Else
                                ' 2.5 per period. At month end the remainder up to 5 is
                                ' charged instead, or nothing once 5 is reached.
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

    ''' <summary>
    ''' Concept 59. A captured Cap1 is used as an amount and, failing that, Cap2 is multiplied by
    ''' gPARAMS02.Alimentos; without capture only category "C" workers get an automatic amount.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim pperiodo As CLS_PERIODO = mPERIODO
                Dim UMA As Double = IIf(.Item("59").AplicaUma = "SI", CType(gPARAMS02.UMA_Diario, Double), CType(gPARAMS02.SalarioMinimoDf, Double))
                Dim MaximoExento As Double = UMA * 2 * 1.2

                ' Clearing first means a value left from an earlier calculation does not carry
                ' over when the rules below assign nothing.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 acts as a count multiplied by the Alimentos parameter; for example
                        ' Cap2 = 10 with Alimentos 25 gives 250.
                        .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Sums the Totals of concepts 40 and 41, so those must already be computed
                        ' for this worker and period.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cleared to 0, then set from Cap1 when captured; otherwise only category "S" workers of
    ''' company 005, branch 005 get SeguroVidaSindicato, in every period.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If ptrabajador.CategoriaFactor.Trim = "S" Then
                        If ptrabajador.ClaveCompania.Trim = "005" And ptrabajador.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computed, whether or not the concept is captured: daily salary times Cap1 days plus
    ''' the Cap2 amount. For example SueldoDiario 400, Cap1 = 3 and Cap2 = 100 give 1300; with both
    ''' zero the Total becomes 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim ptrabajador As CLS_TRABAJADORc
            Dim concp As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                ptrabajador = mTRABAJADOR
                concp = mCONCEPTOS
                concp.Item("61").Total = (ptrabajador.SueldoDiario * concp.Item("61").Cap1) + concp.Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: Cap1 is copied into Total only when the concept is marked captured, otherwise
    ''' Total is left untouched. Concepts 65, 65B, 65C, 65F, 67, 68, 68A, 69, 70, 71D, 72, 73, 74
    ''' and 75 below follow the same pattern.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 wins; otherwise a flat 5 is charged in every period to category "S" workers of
    ''' company 001 whose trimmed type is not exactly "SMA". The balances collection is not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If ptrabajador.CategoriaFactor.Trim = "S" And ptrabajador.ClaveCompania.Trim = "001" And ptrabajador.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66 is charged only when concept 56 already has a non-zero Total, so 56 must be
    ''' computed first. Without capture, PolizaSeguroInfonavit is spread across the bimester, and
    ''' the bimestral accumulation in mANUALES sets the remainder charged in the final period.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim ptrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pperiodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim conp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when Cap1, Cap2 and Cap3 are all zero, so the Total
                            ' becomes 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Once the accumulated amount reaches the policy amount, nothing more is
                        ' charged this bimester.
                        If manual.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If pperiodo.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - manual.Item("66").AcumuladoBimestral
                            Else
                                ' Equal share per period. For example a policy of 30 with
                                ' PeriodosBimestre 4 charges 7.5 in each of the first three
                                ' periods, and the bimester-end period charges 30 - 22.5 = 7.5,
                                ' absorbing any missed or uneven period.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / pperiodo.PeriodosBimestre
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    ' Without a concept 56 total this concept is cleared even when an amount was
                    ' captured.
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 75 gets no automatic amount here; the automatic amount for category "C" workers goes
    ''' to concept 59, built from concepts 40 and 41.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
