' Computes the payroll deductions for one worker in one period. Each result is written into the
' Total of a concept in the collection passed in. Most methods copy the captured amount Cap1 into
' Total when the concept is flagged Capturado. The derived ones read totals that other concepts
' must already hold: 42 for 54, 56 for 66, the day-count concepts for 56, and PERC, 51, 51A, 52
' and NOGR for 55, so the caller has to run those first. Shared state comes from the global tables
' gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT and the parameters in gPARAMS02, and
' every method catches its own exceptions and reports them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESOS

Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO


#Region "Deducciones"
    ''' <summary>
    ''' Manual-only concept: when 53C is not Capturado, its Total is left as it was before the call,
    ''' not reset to zero.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
        ' Any exception in the block is shown with the method name and swallowed, so nothing
        ' reaches the caller and totals set before the failure stay as they are.
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same manual-only pattern as 53C, for concept 53D.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54 and its companion 54A to the same amount in every branch that writes, so the two
    ''' stay equal.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS
                                      )
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured 54 whose Cap1 is zero writes nothing, so both totals keep their
                    ' earlier values rather than falling back to concept 42.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without capture, the amount mirrors the total of concept 42, which must
                    ' already be computed; for example, a 42 total of 300 gives 300 for both 54
                    ' and 54A.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' For a period whose TipoNomina is 6, the copied value is overwritten with
                    ' zero for both concepts.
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

    ''' <summary>
    ''' Manual-only concept 54D; not captured means Total is untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                )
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
    ''' The nested With blocks add nothing; every member is fully qualified inside them.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' LoadKardexBasico is called on the worker just before the shared
                            ' pension calculation, so that routine sees the worker after this
                            ' load.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes the worker, company, payroll type and period keys plus the
                            ' current totals of PERC, 51, 51A, 52 and NOGR, with six zero
                            ' arguments in between. Those totals must be final before this runs,
                            ' or the pension is based on stale amounts.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing-credit deduction 56 either from captured values or from the worker's
    ''' credit type, base days and credit value.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPERIODOS As CLS_PERIODO
        Dim mMOVTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim mDIASBIM As Double
        Dim mMontoBase As Double
        Dim mMontoCalculo As Double
        Dim mDIASLAB As Double

        Dim gDiasPeriodo As Double
        Dim mDT As DataRow()

        Dim mCreditoInfonavit As Double = 0
        Dim mCreditoMensual As Double
        Dim mvSQL As String
        Dim mDTINF As DataRow()


        Dim gDIASINCAP As Double
        Try
            ' The local aliases are plain reference copies of the parameters, so writes through
            ' them reach the caller's objects.
            mPERIODOS = mPERIODO
            mMOVTOS = mANUALES
            mTRABAJADOR_ = mTRABAJADOR
            ' Days in the calendar month of the period's start date, not the period length. A
            ' period starting in a 31-day month gives 31 and a February start gives 28 or 29.
            gDiasPeriodo = DateTime.DaysInMonth(mPERIODOS.FechaInicial.Year, mPERIODOS.FechaInicial.Month)

            mCONCEPTO = mCONCEPTOS.Item("56")
            With mCONCEPTO

                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 wins, in that order. If
                ' all three are zero, Total becomes zero rather than being left alone.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If
                Else

                    ' Tipo_mov_infonavit equal to 1 forces a zero deduction and leaves the whole
                    ' function at once, skipping every credit-type branch below.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Total = 0
                        Exit Function

                    End If

                    ' Only credit types 1 to 4 are calculated. Any other type leaves Total at
                    ' whatever value it held on entry.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from the worker's DiasCalculoInfonavit and
                        ' subtracts one day for each absence and incapacity row dated from the
                        ' credit start date to the period's end date.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            mDIASBIM = mTRABAJADOR.DiasCalculoInfonavit

                            'si hay faltas del infonavit en el periodo
                            mvSQL = String.Format("(cve146='{0}') and (fha194>='{1}' and fha194<='{2}') and (tipo IN ('F','O','P','R','S'))",
                                         mTRABAJADOR.Clave.Trim.Replace("'", "''"), Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy"), Format(mPERIODOS.FechaFinal, "dd/MM/yyyy"))
                            ' Each row in gdtFALTAS that matches the worker key and date range
                            ' with tipo F, O, P, R or S counts as one day. Single quotes in the
                            ' key are doubled so the filter expression stays valid.
                            mDTINF = gdtFALTAS.Select(mvSQL)
                            Dim mFALTAS As Integer = mDTINF.Length

                            'se restan las incapacidades
                            mvSQL = String.Format("(CLAVE_TRABAJADOR='{0}') and (FECHA>='{1}' and FECHA<='{2}') and (tipo in ('I','M','T'))",
                                                 mTRABAJADOR.Clave.Trim.Replace("'", "''"), Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy"), Format(mPERIODOS.FechaFinal, "dd/MM/yyyy"))

                            ' The same range is searched in gdtINCAPACIDADES for tipo I, M or T,
                            ' and these rows add to the same day count.
                            mDTINF = gdtINCAPACIDADES.Select(mvSQL)

                            mFALTAS += mDTINF.Length

                            ' For example, 15 base days with 2 absences and 1 incapacity leave 12
                            ' days.
                            mDIASBIM -= mFALTAS

                            ' The days are clamped at zero so more absences than base days cannot
                            ' produce a negative deduction.
                            If mDIASBIM <= 0 Then
                                mDIASBIM = 0
                            End If
                        Else
                            ' Non-proportional mode adds up seven day concepts, from DNOM through
                            ' SEPVA, which must already hold this period's totals. For example,
                            ' DNOM 14 plus DVAC 1 gives 15 days when the rest are zero.
                            mDIASBIM = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total
                        End If

                        ' Types 1 and 4 treat the credit as a percentage of the integrated daily
                        ' salary, found either from the discount table or taken straight from
                        ' ValorCredito.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then   'inf pesos o abierto
                            ' Credits granted on or before the fixed cutoff get their percentage
                            ' from the discount table; later grants use ValorCredito as the
                            ' percentage directly.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                ' IIf evaluates both arguments and returns Object. AplicaUma equal
                                ' to "SI" selects the daily UMA, and any other value selects the
                                ' minimum wage.
                                mMontoBase = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Expresses the integrated salary in multiples of the base. For
                                ' example, a salary of 600 over a base of 200 gives 3.
                                mMontoCalculo = mTRABAJADOR.SueldoIntegrado / mMontoBase

                                ' Picks the bracket whose lower bound is strictly below the
                                ' multiple and whose upper bound is at or above it, so a multiple
                                ' exactly on a boundary falls into the lower bracket.
                                mDT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mMontoCalculo & " AND Rango_superior >= " & mMontoCalculo)

                                ' With no matching bracket the percentage stays 0, and the
                                ' deduction computed below is zero.
                                If mDT.Length > 0 Then

                                    ' Only values of 20, 25 and 30 are looked up, in the column
                                    ' with that name in the first matching row.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        mCreditoInfonavit = mDT(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        mCreditoInfonavit = mDT(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        mCreditoInfonavit = mDT(0)("30%")
                                    Else
                                        ' Any other credit value is taken as the percentage
                                        ' itself, even on the table path.
                                        mCreditoInfonavit = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                ' For credits granted after the cutoff, ValorCredito is used
                                ' directly as the percentage.
                                mCreditoInfonavit = mTRABAJADOR.ValorCredito
                            End If


                            ' Percentage times integrated salary times days, over 100. For
                            ' example, 20 × 500 × 12 / 100 = 1200.
                            .Total = mCreditoInfonavit * (mTRABAJADOR.SueldoIntegrado * mDIASBIM) / 100
                            mCreditoMensual = mTRABAJADOR.SueldoIntegrado * gDiasPeriodo * (mCreditoInfonavit / 100)


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'VSM
                            ' The fixed monthly amount is prorated by the days in the start month.
                            ' For example, 3000 / 30 × 15 = 1500.
                            .Total = mTRABAJADOR.ValorCredito / gDiasPeriodo * mDIASBIM
                            mCreditoMensual = mTRABAJADOR.ValorCredito

                            'patch
                            mCreditoMensual = mCreditoMensual / 30 * gDiasPeriodo

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'SUBSIDIO
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim mVSUBSIDIO As Double = gPARAMS02.FactorSubcidio
                                ' The factor times the credit value, doubled, is spread over the
                                ' period's Dias_Bim and multiplied by the days. For example, with
                                ' factor 2, value 100, Dias_Bim 60 and 15 days: (2 × 100 × 2) / 60
                                ' × 15 = 100. Both branches of the factor check compute this the
                                ' same way.
                                .Total = (mVSUBSIDIO * mTRABAJADOR.ValorCredito * 2) / mPERIODOS.Dias_Bim * mDIASBIM
                                mCreditoMensual = mVSUBSIDIO * mTRABAJADOR.ValorCredito

                                'patch
                                mCreditoMensual = mCreditoMensual / 30 * gDiasPeriodo
                            Else
                                Dim mVSUBSIDIO As Double = gPARAMS02.FactorSubcidio
                                .Total = (mVSUBSIDIO * mTRABAJADOR.ValorCredito * 2) / mPERIODOS.Dias_Bim * mDIASBIM
                                mCreditoMensual = mVSUBSIDIO * mTRABAJADOR.ValorCredito

                                'patch
                                mCreditoMensual = mCreditoMensual / 30 * gDiasPeriodo
                            End If
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Manual-only concept 56B; not captured leaves Total untouched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check here: the first non-zero of Cap1, Cap2 and Cap3 is used, and if all are
    ''' zero Total is left untouched.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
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

    ''' <summary>
    ''' Same first-non-zero rule as 56A, applied to 56C; the extra collections are accepted but not
    ''' read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                              )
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
            ' The message text starts with a p_ prefix instead of this method's d_ name, which
            ' matters when matching error reports to methods.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The union fee is either the captured Cap1 or a fixed parameter amount for workers whose
    ''' trimmed CategoriaFactor is "S".
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOS As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mMOVTOS As CLS_COLLECTION_CONCEPTOS
        Dim mMontoBase As Double
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODOS = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mMOVTOS = mANUALES
            mMontoBase = IIf(mCONCEPTOS_.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS_
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' Both conditions must hold. For a worker outside that category, or when
                    ' CuotaSindicalMonto is zero, Total is left as it was, not zeroed.
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only workers whose trimmed CategoriaFactor is "S" can have 58A set, and only from a captured
    ''' Cap1. The nested With blocks only change what the leading dot refers to.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS
                                           )
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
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

    ''' <summary>
    ''' Same rule as 58A, applied to concept 58B.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mANUALES As CLS_COLLECTION_CONCEPTOS
                                                    )
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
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
    ''' Cafeteria deduction taken from a captured amount or a captured count times the food
    ''' parameter.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                          )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODOS As CLS_PERIODO
        Dim mMontoBase As Double
        Dim mTope As Double
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODOS = mPERIODO
            mMontoBase = IIf(mCONCEPTOS_.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTope = mMontoBase * 2 * 1.2
            ' Reset first so an uncaptured 59, or one with both Cap1 and Cap2 at zero, always ends
            ' at zero instead of keeping an earlier value.
            mCONCEPTOS_.Item("59").Total = 0
            If mCONCEPTOS_.Item("59").Capturado Then
                If mCONCEPTOS_.Item("59").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("59").Total = mCONCEPTOS_.Item("59").Cap1
                ElseIf mCONCEPTOS_.Item("59").Cap2 <> 0 Then
                    ' Cap2 is a quantity priced at gPARAMS02.Alimentos. For example, 10 × 25 gives
                    ' 250. Cap1 takes priority whenever it is non-zero.
                    mCONCEPTOS_.Item("59").Total = mCONCEPTOS_.Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mCONCEPTOS_.Item("59").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life-insurance deduction: the captured amount if present, otherwise the union parameter for
    ''' workers whose trimmed CategoriaFactor is "S".
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                      )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            ' Reset to zero so workers outside the "S" category without a capture always end at
            ' zero.
            mCONCEPTOS_.Item("60A").Total = 0
            If mCONCEPTOS_.Item("60A").Capturado Then
                mCONCEPTOS_.Item("60A").Total = mCONCEPTOS_.Item("60A").Cap1
            Else
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                    mCONCEPTOS_.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance deduction.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            ' Copies Cap1 whether or not the concept is Capturado, so an uncaptured 61 is set to
            ' whatever Cap1 holds, usually zero.
            mCONCEPTOS_.Item("61").Total = mCONCEPTOS_.Item("61").Cap1

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Manual-only concept 65; the local aliases are not read beyond the concept lookups.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODOS As CLS_PERIODO
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODOS = mPERIODO

            If mCONCEPTOS_.Item("65").Capturado Then
                mCONCEPTOS_.Item("65").Total = mCONCEPTOS_.Item("65").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual-only concept 65A; the balances collection is accepted but not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION
                                           )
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
    ''' Manual-only concept 65B; not captured leaves Total untouched.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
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
    ''' Manual-only concept 65C, same pattern as 65B.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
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
    ''' Manual-only concept 65F, same pattern as 65B.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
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
    ''' Housing-insurance premium, charged only when the credit deduction 56 is non-zero, so
    ''' d_56_CreditoInfonavit must run before this.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODOS As CLS_PERIODO
        Dim mMOVTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADOR_ = mTRABAJADOR

            mPERIODOS = mPERIODO

            mCONCEPTOS_ = mCONCEPTOS

            mMOVTOS = mANUALES

            ' With no credit deduction this period, 66 is forced to zero even if a manual amount
            ' was captured.
            If mCONCEPTOS_.Item("56").Total <> 0 Then
                If mCONCEPTOS_.Item("66").Capturado Then
                    mCONCEPTOS_.Item("66").Total = mCONCEPTOS_.Item("66").Cap1

                Else
                    ' The premium is spread across the bimester until the accumulated amount in
                    ' the annual collection reaches the policy value. Once it is reached, nothing
                    ' more is charged.
                    If mMOVTOS.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' The last period of the bimester charges whatever remains. For example,
                        ' with a policy of 30 and 20 accumulated it charges 10, which makes up for
                        ' any period that was skipped.
                        If mPERIODOS.IsBimestreFin Then
                            mCONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mMOVTOS.Item("66").AcumuladoBimestral
                        Else
                            ' Other periods charge an even share. For example, a policy of 30 over
                            ' 4 periods gives 7.5 each.
                            mCONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODOS.PeriodosBimestre
                        End If
                    Else
                        mCONCEPTOS_.Item("66").Total = 0
                    End If

                End If
            Else
                mCONCEPTOS_.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual-only concept 67; not captured leaves Total untouched.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                    )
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
    ''' Manual-only concept 68, same pattern as 67.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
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
    ''' Manual-only concept 68A, same pattern as 67.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )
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

#End Region 'Deducciones

End Class
