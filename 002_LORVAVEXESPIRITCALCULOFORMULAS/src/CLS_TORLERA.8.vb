' Computes the deduction concepts of one worker's payroll for one period, each method writing the
' Total of one or a few entries in the concept collection, looked up by concept code. Most follow
' one pattern: a concept captured by hand takes its captured amount, and otherwise the method
' either leaves the Total alone or derives it from the worker, the period, gPARAMS02 parameters,
' other concepts' totals or the global absence, disability and Infonavit discount tables. Several
' methods read totals written elsewhere, such as 54 copying 42, 55 using PERC, 51, 51A, 52 and
' NOGR, and 66 depending on 56, so those must be computed first. Every method catches its own
' exceptions, shows the message prefixed with a method label, and keeps any Total already written
' before the failure.
Imports LORVAVEX.ESPIRIT.CONSULTAS

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

#Region "d_ Detecciones de conceptos"

    ''' <summary>
    ''' Pantry vouchers are only ever taken from the captured amount; when 53D is not captured its
    ''' Total is left as the caller had it, so no automatic value is produced here.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado marks a concept entered by hand for this period, and Cap1 holds the
                ' amount that becomes the Total.
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund: sets both 54 and its companion 54A to the same amount, so the two always move
    ''' together in every branch that writes them.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured 54 with Cap1 equal to zero writes nothing, so 54 and 54A keep
                ' whatever Total they already had rather than falling back to concept 42.
                If .Item("54").Capturado Then
                    If Not (.Item("54").Cap1 = 0) Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without capture the fund mirrors concept 42's Total, which must already be
                    ' computed; if 42 is still 0 both concepts become 0.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Payroll type 6 overrides the copy from 42 and zeroes both concepts, but only
                    ' on the non-captured path; a captured amount still applies for type 6.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Alimony: a captured amount wins; otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia using the worker's company and key, the payroll type
    ''' as text, the period key and several totals already computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' mCONCEPTOS is qualified explicitly throughout, so the nested With blocks
                        ' only change what a bare dot means, and it is mPERIODO that supplies
                        ' .TipoNomina and .Clave below.
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' CAMBIO 089
                            mTRABAJADOR.LoadKardexBasico()

                            ' LoadKardexBasico runs on the worker first, before this call; the
                            ' arguments include the PERC, 51, 51A, 52 and NOGR totals, so those
                            ' concepts must be calculated before this method, and the six literal
                            ' zeros fill positions of the call with nothing from this payroll.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(.TipoNomina), .Clave, _
                                                                                        mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, _
                                                                                        0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Descuentos del Infonavit
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Infonavit credit discount for concept 56; a captured value wins, otherwise the amount
        ' depends on the worker's credit type, 1 and 4 as a percentage of integrated salary, 2 as
        ' a fixed monthly amount and 3 as a multiple of the daily UMA or minimum wage, scaled by
        ' the days being charged.
        Dim mPERIODO_DIAS As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mDIAS_ACREDITADO, mSUELDO_INTEGRADO, mTIPO_CAMBIO_DOLAR, mcredito As Double
        Dim mVALOR_CREDITO As Double = 0
        Dim TotalFaltas As Integer
        Dim miSql As String, mDataRow() As DataRow
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mANUALES
                        ' Calendar days of the month the period starts in, not the period length;
                        ' a period starting in February of a leap year gives 29, in any 31-day
                        ' month 31.
                        mPERIODO_DIAS = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                        With mTRABAJADOR
                            ' Inside the innermost With, a bare .Total and .Cap1 refer to this
                            ' concept 56 object, not to the collections named in the outer blocks.
                            mCONCEPTO = mCONCEPTOS.Item("56")
                            With mCONCEPTO
                                ' CAMBIO 086
                                If (.Capturado) Then
                                    ' CAMBIO 089
                                    If Not (.Cap1 = 0) Then
                                        ' The first non-zero of Cap1, Cap2 and Cap3 becomes the
                                        ' Total, in that order; if all three are zero a captured
                                        ' 56 is forced to 0 rather than calculated.
                                        .Total = .Cap1
                                    ElseIf Not (.Cap2 = 0) Then
                                        .Total = .Cap2
                                    ElseIf Not (.Cap3 = 0) Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                Else
                                    ' A worker whose Tipo_mov_infonavit is 1 gets 0 on the Else
                                    ' branch below; any other value goes on to the credit-type
                                    ' checks.
                                    If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                                        ' Credit types outside 1 to 4 reach no assignment, so the
                                        ' Total of 56 is left unchanged for them.
                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                            ' Proportional workers start from DiasCalculoInfonavit
                                            ' and lose one day for each absence or disability row
                                            ' between the credit start date and the period end;
                                            ' non-proportional workers use the period's paid-day
                                            ' totals instead.
                                            If mTRABAJADOR.InfonavitProporcional Then
                                                'obtener los dias reales de descuento de Infonavit
                                                ' CAMBIO 046
                                                mDIAS_ACREDITADO = mTRABAJADOR.DiasCalculoInfonavit

                                                ' Absence filter for the global gdtFALTAS table:
                                                ' this worker's key, with any apostrophe doubled so
                                                ' the quoted literal stays valid, dates within the
                                                ' credit-to-period-end window written as dd/MM/yyyy,
                                                ' and only types F, O, P, R and S; each matching row
                                                ' counts as one day.
                                                miSql = "(cve146='" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fha194>='" + Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"
                                                mDataRow = gdtFALTAS.Select(miSql)
                                                TotalFaltas = mDataRow.Length
                                                ' Same window against gdtINCAPACIDADES for types I,
                                                ' M and T, whose matching row count is added to the
                                                ' absences.
                                                miSql = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (FECHA>='" + Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (tipo in ('I','M','T'))"
                                                mDataRow = gdtINCAPACIDADES.Select(miSql)
                                                TotalFaltas = TotalFaltas + mDataRow.Length
                                                ' Example: 30 credit days, 2 absence rows and 1
                                                ' disability row leave 27 days charged.
                                                mDIAS_ACREDITADO = mDIAS_ACREDITADO - TotalFaltas

                                                ' More absences than credit days would give a
                                                ' negative count, so the days are clamped at 0,
                                                ' which makes the Total 0 for any credit type.
                                                If (mDIAS_ACREDITADO <= 0) Then
                                                    mDIAS_ACREDITADO = 0
                                                End If
                                            Else
                                                ' Non-proportional days are the sum of the DNOM,
                                                ' DVAC, DIASC, DPEND and SEPD totals, which must
                                                ' already be set; for example 15 + 0 + 0 + 0 + 0
                                                ' gives 15 days.
                                                mDIAS_ACREDITADO = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                            End If
                                            ' Types 1 and 4 give Total = percentage × integrated
                                            ' salary × days ÷ 100; for example 20% of a 500 daily
                                            ' salary over 15 days gives 20 × 7500 ÷ 100 = 1500.
                                            If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4) Then
                                                ' Credits granted on or before the cutoff date look
                                                ' up their percentage in the gdtDESCUENTOsINFONAVIT
                                                ' range table; later credits use ValorCredito
                                                ' directly as the percentage.
                                                If (mTRABAJADOR.FechaOtorgamiento <= "30/1/1998") Then
                                                    ' Despite its name, this holds the daily UMA when
                                                    ' concept 56 is flagged AplicaUma "SI" and the
                                                    ' Mexico City minimum wage otherwise; dividing the
                                                    ' integrated salary by it expresses the salary as a
                                                    ' multiple of that base.
                                                    mTIPO_CAMBIO_DOLAR = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                    mSUELDO_INTEGRADO = mTRABAJADOR.SueldoIntegrado / mTIPO_CAMBIO_DOLAR
                                                    ' Selects the range whose lower bound is strictly
                                                    ' below and upper bound at or above the salary
                                                    ' multiple, so a value exactly on a boundary falls
                                                    ' in the lower range.
                                                    mDataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSUELDO_INTEGRADO & " AND Rango_superior >= " & mSUELDO_INTEGRADO)
                                                    ' When no range matches, mVALOR_CREDITO keeps its
                                                    ' initial 0 and the Total computed below is 0.
                                                    If mDataRow.Length > 0 Then
                                                        ' ValorCredito values 20, 25 and 30 pick the table
                                                        ' column named for that percentage in the first
                                                        ' matching row; any other value is used as the
                                                        ' percentage itself.
                                                        If (mTRABAJADOR.ValorCredito = 20) Then
                                                            mVALOR_CREDITO = mDataRow(0)("20%")
                                                        ElseIf (mTRABAJADOR.ValorCredito = 25) Then
                                                            mVALOR_CREDITO = mDataRow(0)("25%")
                                                        ElseIf (mTRABAJADOR.ValorCredito = 30) Then
                                                            mVALOR_CREDITO = mDataRow(0)("30%")
                                                        Else
                                                            mVALOR_CREDITO = mTRABAJADOR.ValorCredito
                                                        End If
                                                    End If
                                                Else
                                                    mVALOR_CREDITO = mTRABAJADOR.ValorCredito
                                                End If
                                                '---------------------------------------------------------------------------------
                                                'Este es el nuevo credito infonavit modificado el 30 de enero de 1998
                                                '---------------------------------------------------------------------------------
                                                ' CAMBIO 072
                                                .Total = mVALOR_CREDITO * (mTRABAJADOR.SueldoIntegrado * mDIAS_ACREDITADO) / 100
                                                ' Las aportaciones se calculan multiplicando el salario integrado por los días del mes y el % del crédito
                                                mcredito = mTRABAJADOR.SueldoIntegrado * mPERIODO_DIAS * (mVALOR_CREDITO / 100)
                                            ElseIf (mTRABAJADOR.TipoCredito = 2) Then
                                                ' Type 2 treats ValorCredito as a monthly amount
                                                ' prorated over the month's calendar days; for
                                                ' example 3000 in a 31-day month with 15 days
                                                ' charged gives 3000 ÷ 31 × 15 ≈ 1451.61.
                                                .Total = mTRABAJADOR.ValorCredito / mPERIODO_DIAS * mDIAS_ACREDITADO
                                                mcredito = mTRABAJADOR.ValorCredito
                                                mcredito = mcredito / 30 * mPERIODO_DIAS
                                            ElseIf (mTRABAJADOR.TipoCredito = 3) Then
                                                ' Type 3 multiplies the base (daily UMA or minimum
                                                ' wage, as for types 1 and 4) by ValorCredito,
                                                ' doubles it as a two-month amount, divides by the
                                                ' period's Dias_Bim and multiplies by the charged
                                                ' days plus the DAUS total; with a base of 100,
                                                ' ValorCredito 10, 61 days and 15 + 0 days that is
                                                ' 2000 ÷ 61 × 15 ≈ 491.80.
                                                mTIPO_CAMBIO_DOLAR = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                ' CAMBIO 071
                                                .Total = mTIPO_CAMBIO_DOLAR * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDIAS_ACREDITADO + mCONCEPTOS.Item("DAUS").Total)
                                                ' mcredito is a monthly figure kept only in this
                                                ' local variable, scaled from a 30-day month to the
                                                ' month's calendar days.
                                                mcredito = mTIPO_CAMBIO_DOLAR * mTRABAJADOR.ValorCredito
                                                mcredito = mcredito / 30 * mPERIODO_DIAS
                                            End If
                                        End If
                                    Else
                                        ' Tipo_mov_infonavit equal to 1 forces the discount to 0
                                        ' on the non-captured path.
                                        .Total = 0
                                    End If
                                End If
                            End With
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit refund 56B is only filled from the captured amount; without capture its Total is
    ''' not touched, and the nested With blocks have no effect because every access is fully
    ''' qualified.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ' CAMBIO 046
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike most concepts here there is no Capturado check: the first non-zero of Cap1, Cap2
        ' and Cap3 becomes the Total, and when all are zero the existing Total stays.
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ' CAMBIO 46
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same first-non-zero rule as 56A, applied to 56C; the extra annual, balance and overtime
        ' parameters are not read.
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
    ''' Union dues: a captured amount wins; otherwise only workers whose trimmed CategoriaFactor is
    ''' "S" are charged gPARAMS02.CuotaSindicalMonto, and only when that amount is non-zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mUMA As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mANUALES
                        mUMA = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            With mTRABAJADOR
                                ' When the worker is not "S" or the parameter is zero, the Total
                                ' of 58 keeps its previous value instead of being reset to 0.
                                If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                            End With
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union life insurance 58A applies only to workers whose trimmed CategoriaFactor is "S"; for
    ''' anyone else even a captured amount is ignored and the Total is left as is.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .CategoriaFactor.Trim = "S" Then
                                If (mCONCEPTOS.Item("58A").Capturado) Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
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
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Same rule as 58A for 58B: the captured amount is applied only to "S"
                            ' workers and nothing is written otherwise.
                            If .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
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
    ''' Canteen deduction: the Total is reset to 0 before anything else, so a non-captured 59 always
    ''' ends at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mUMA As Double
        Dim mTOPE As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mUMA = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mTOPE = mUMA * 2 * 1.2
                        mCONCEPTOS.Item("59").Total = 0
                        ' Cap1 is taken as a ready amount; otherwise Cap2 is a count priced at
                        ' gPARAMS02.Alimentos, for example 5 meals at 40 give 200.
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                mCONCEPTOS.Item("59").Total = 0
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
    ''' Life insurance 60A is reset to 0 first; a captured Cap1 then wins, otherwise "S" workers are
    ''' charged gPARAMS02.SeguroVidaSindicato and everyone else stays at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Salary advance is always recalculated, with no Capturado check: Cap1 is a number of days
        ' at the worker's daily salary and Cap2 a fixed amount added on, for example 3 days at 400
        ' plus 150 gives 1350; with both caps at zero the Total becomes 0.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Anticipo sueldo
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other deductions 65 come only from the captured amount; an uncaptured 65 keeps its existing
    ''' Total.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Funeral expenses 65A: captured amount only; the balances collection passed in is not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Petty cash advance 65B: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Call discount 65C: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Card replacement 65F: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Housing insurance 66 is charged only when the Infonavit discount 56 has a non-zero Total, so
    ''' d_56_CreditoInfonavit must run before this method.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If Not (mCONCEPTOS.Item("56").Total = 0) Then
                                ' A captured 66 uses the first non-zero of Cap1, Cap2 and Cap3;
                                ' when all three are zero the Total becomes Cap1, which is 0.
                                If mCONCEPTOS.Item("66").Capturado Then
                                    If Not (mCONCEPTOS.Item("66").Cap1 = 0) Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf Not (mCONCEPTOS.Item("66").Cap2 = 0) Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf Not (mCONCEPTOS.Item("66").Cap3 = 0) Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' CAMBIO 089
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' The innermost With is mANUALES, so
                                    ' .Item("66").AcumuladoBimestral reads the accumulated amount
                                    ' from the annual collection, not from the period's concepts.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' Below the policy amount, a bimester-ending period
                                        ' charges only the remainder (policy 15 with 10
                                        ' accumulated gives 5), while any other period charges the
                                        ' full policy; once the accumulation reaches the policy
                                        ' the charge is 0.
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        Else
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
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
    ''' Housing deduction 67: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Liabilities deduction 68: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Dentist deduction 68A: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Store deduction 69: captured amount only, otherwise left unchanged.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
End Class
