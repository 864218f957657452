' Calculates the totals of payroll deduction concepts for one worker in one pay period. Each
' method reads and writes entries of a shared concept collection keyed by code. A captured value
' usually takes the place of the formula. Several formulas read the Totals of other concepts (53,
' 42, 51, 52, PERC, DNOM, 40, 41 and others), so those must be calculated earlier in the run. Each
' method catches its own errors and shows them in a message box, so a failure leaves that
' concept's Total as it was and lets the remaining concepts still run. With Option Strict Off, the
' late-bound DataRow reads and the IIf result in the Infonavit method convert implicitly to
' Double.
Option Strict Off
Option Explicit On

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' When concept 53D is captured, Cap1 becomes its Total. Otherwise it is set only for company
    ''' "002" at month end with factor type SPA, SNA or SMB. In that case it is concept 53's Total
    ''' times 0.001, so 10,000 gives 10. In every other case the Total is left untouched rather than
    ''' reset.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        Else
                            ' VB's And/Or evaluate every operand. The parentheses group the three
                            ' factor types, so any one of them qualifies together with the company
                            ' and month-end checks.
                            If mTRABAJADOR.ClaveCompania.Trim() = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim() = "SPA" Or mTRABAJADOR.TipoFactor.Trim() = "SNA" Or mTRABAJADOR.TipoFactor.Trim() = "SMB") Then
                                mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53").Total * 0.001
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Reports the error and returns normally, so the caller goes on to the next concept.
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 54 and 54A equal. A captured 54 with a nonzero Cap1 sets both. A captured 54
    ''' whose Cap1 is zero leaves both untouched. An uncaptured 54 copies concept 42's Total into
    ''' both.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        ' Concept 42 must already be calculated, or a stale or zero Total is
                        ' copied.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        ' This override has to come after the copy above, so payroll type 6 always
                        ' ends with both concepts at zero.
                        If mPERIODO.TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value is applied. Without one, the 54D Total keeps whatever value it already
    ''' had.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("54D").Capturado Then
                            mCONCEPTOS.Item("54D").Total = mCONCEPTOS.Item("54D").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 uses Cap1. Otherwise the shared CalculaPensionAlimenticia routine computes the
    ''' amount from total perceptions and the deductions already calculated for this period.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim deduc As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Sums the already-calculated 51, 51B and 51C deductions into one
                            ' figure, so 300 + 50 + 0 passes 350 as deduc.
                            deduc = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the innermost With block, .TipoNomina resolves to mPERIODO.
                            ' Concept 51A and 52 totals are passed as separate arguments, followed
                            ' by five literal zeros.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, deduc, _
                             mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or zero. A Tipo_mov_infonavit
    ''' of 1 forces zero. Otherwise credit types 1 to 4 get a formula applied to a count of discount
    ''' days, and any other type leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim totalDiasDescuento As Double = 0
        Dim diasMes As Double, uma As Double
        Dim uma2 As Double, totalDiasIncap As Integer
        Dim drD() As DataRow, drS() As DataRow
        Dim Bruto As Double, Pct As Double
        Dim query As String, sm As Double
        Dim adicional As Integer
        Try
            With mPERIODO
                Dim concepto As CLS_CONCEPTO
                ' The month length comes from the period's start date, so it ranges from 28 to 31.
                diasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                adicional = 0
                ' One extra discount day is granted only when five conditions all hold: a 31-day
                ' month, a category starting with Q or M, month end, CategoriaFactor "C", and
                ' PagoConfianza on. The extra day is used only in the non-proportional branch.
                If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And .IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                    adicional = 1
                End If

                concepto = mCONCEPTOS.Item("56")
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                    Else
                        If concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        Else
                            If concepto.Cap3 <> 0 Then
                                concepto.Total = concepto.Cap3
                            Else
                                concepto.Total = 0
                            End If
                        End If
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' This is reached only for uncaptured workers whose Tipo_mov_infonavit is not
                    ' 1.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from the worker's own day count and
                            ' subtract absence and incapacity rows.
                            totalDiasDescuento = mTRABAJADOR.DiasCalculoInfonavit

                            ' Each matching row in gdtFALTAS counts as one day. A row matches on
                            ' worker key, a fha194 date between the credit start and the period
                            ' end, and a type of F, O, P, R or S.
                            query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            drD = gdtFALTAS.Select(query)
                            totalDiasIncap = drD.Length

                            ' Incapacity rows of type I, M or T in the same date window are added
                            ' to the same count.
                            query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            drD = gdtINCAPACIDADES.Select(query)
                            totalDiasIncap += drD.Length
                            totalDiasDescuento = totalDiasDescuento - totalDiasIncap
                            ' The count is clamped at zero. For example, 10 days less 4 absences
                            ' and 3 incapacities leaves 3, while 10 less 12 becomes 0 rather than
                            ' going negative.
                            If totalDiasDescuento <= 0 Then totalDiasDescuento = 0
                        Else
                            ' Non-proportional credits take the day totals of DNOM, DVAC, DIASC,
                            ' DPEND and SEPD, which must be calculated before this concept.
                            totalDiasDescuento = (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total)
                            totalDiasDescuento = totalDiasDescuento + adicional
                        End If
                        ' Types 1 and 4 are percentage credits: the Total is Pct percent of the
                        ' integrated daily salary multiplied by the discount days.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before a fixed cutoff look up their percentage
                            ' in gdtDESCUENTOsINFONAVIT. The lookup uses the integrated salary
                            ' divided by the value GetSalarioMinimo_ returns. Later credits use
                            ' ValorCredito directly.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                Bruto = (mTRABAJADOR.SueldoIntegrado / sm)
                                ' The range match excludes the lower bound and includes the upper
                                ' one. If no row matches, Pct keeps its initial 0, so the Total
                                ' becomes 0.
                                drS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Bruto & " AND Rango_superior >= " & Bruto)
                                If drS.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the table column of
                                    ' the same name. Any other value is used as the percentage
                                    ' itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Pct = drS(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Pct = drS(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Pct = drS(0)("30%")
                                    Else
                                        Pct = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Pct = mTRABAJADOR.ValorCredito
                            End If
                            ' With Pct 20, SueldoIntegrado 500 and 15 days, the Total is 20 * 7500
                            ' / 100 = 1500.
                            concepto.Total = Pct * (mTRABAJADOR.SueldoIntegrado * totalDiasDescuento) / 100
                            uma = (mTRABAJADOR.SueldoIntegrado * diasMes * (Pct / 100))
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed amount by the days in the month. For
                            ' example, 3100 over 31 days is 100 per day, which gives 1500 for 15
                            ' days.
                            concepto.Total = (mTRABAJADOR.ValorCredito / diasMes) * totalDiasDescuento
                            uma = mTRABAJADOR.ValorCredito
                            uma = (uma / 30) * diasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' IIf evaluates both parameters. Only the one matching Aplica_Uma =
                            ' "SI" becomes the daily base.
                            uma2 = (IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' Type 3 multiplies the daily base by ValorCredito and doubles it,
                            ' then spreads it over the days in Dias_Bim. With a base of 100, a
                            ' ValorCredito of 30, Dias_Bim of 60 and 15 days, this gives 6000 / 60
                            ' * 15 = 1500.
                            concepto.Total = uma2 * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * totalDiasDescuento
                            uma = uma2 * mTRABAJADOR.ValorCredito
                            uma = (uma / 30) * diasMes
                        End If
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the deduction even though the worker may
                    ' have a credit type set.
                    concepto.Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value is applied. Otherwise the 56B Total is left as it already was.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("56B").Capturado Then
                            mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check. The first nonzero Cap1, Cap2 or Cap3 wins, and if all three are
    ''' zero the Total is left unchanged rather than set to zero.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                Else
                    If .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    Else
                        If .Item("56A").Cap3 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule as 56A and ignores the worker, period and collection data.
    ''' If all three captures are zero, the prior Total stays.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                Else
                    If .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    Else
                        If .Item("56C").Cap3 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 uses Cap1. Workers of type SAK pay 2% of the daily salary for each DNOM, DVAC
    ''' and DPEND day, so 200 per day over 15 days is 4 * 15 = 60. Other types keep their prior
    ''' Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim sm As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        sm = gPARAMS02.SalarioMinimoZona
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            If .TipoTrabajador.Trim = "SAK" Then
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58A uses Cap1. Otherwise a fixed amount is applied, and a worker who does not
    ''' qualify keeps the prior Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            ' Only workers whose trimmed type is exactly "SAK" get the charge.
                            If .TipoTrabajador.Trim = "SAK" Then
                                mCONCEPTOS.Item("58A").Total = 34.5
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies "009" and "012" with CategoriaFactor "S". A captured value uses
    ''' Cap1. Otherwise the month-end run tops the monthly accumulation up to 5 (an accumulated 2.5
    ''' gives 2.5, 0 gives 5). Every other case, including month end with 5 or more already
    ''' accumulated, charges 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                            If .CategoriaFactor.Trim() = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' VB's And evaluates both sides, so concept 58B must exist in
                                    ' mANUALES even when the period is not month end.
                                    If mPERIODO.IsMesFin() And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is reset to zero first, so a worker who matches no branch ends this period at zero
    ''' instead of keeping an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim kalimentos As Double, sm As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        sm = gPARAMS02.SalarioMinimoDf
                        kalimentos = sm * 2 * 1.2
                        mCONCEPTOS.Item("59").Total = 0
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                If mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                    ' The Cap2 quantity is multiplied by the configured Alimentos
                                    ' rate, so 10 * 45 gives 450.
                                    mCONCEPTOS.Item("59").Total = (mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos)
                                Else
                                    mCONCEPTOS.Item("59").Total = 0
                                End If
                            End If
                        Else
                            ' Exact match against the listed types. Canteen charge
                            ' equals concepts 40 plus 41, which must already be calculated.
                            If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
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

    ''' <summary>
    ''' The Total is reset to zero, then replaced by captured Cap1. Failing that, only category "S"
    ''' workers in company "005" and branch "005" get the configured SeguroVidaSindicato amount.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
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

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The Total is always recomputed without a Capturado check. Cap1 multiplies
                    ' the daily salary and Cap2 adds a flat amount, so 300 * 2 + 150 gives 750,
                    ' and zero captures give 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a captured Cap1 only; an uncaptured 63 keeps its prior Total.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 is set from a capture alone and has no formula.
    ''' </summary>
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

    ''' <summary>
    ''' A captured value uses Cap1. Otherwise category "S" workers of company "001" whose type is
    ''' not SMA are charged a fixed 5. Everyone else keeps the prior Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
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
    ''' Applies only a captured Cap1. The 65B Total is never computed or reset here.
    ''' </summary>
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

    ''' <summary>
    ''' Applies only a captured Cap1, with no default amount.
    ''' </summary>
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

    ''' <summary>
    ''' Applies only a captured Cap1. Without a capture, the 65F Total stays as it was.
    ''' </summary>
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

End Class
