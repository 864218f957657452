' Payroll formulas for the tax, subsidy and fee-withholding concepts in a worker's period run.
' Each method reads and writes the Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo
' fields of concepts fetched by string code from the collection it is passed, so results live in
' that shared collection rather than in return values. A recurring rule lets a captured amount
' replace the calculated one, usually taking the first nonzero of Cap1, Cap2, Cap3. Some methods
' depend on others: d_51F_IVA_RETENIDO_ reads the 51J total, and d_51x_REGLAMENTO_86_ zeroes
' totals that d_51_ISPT_SA_ writes, so call order matters. Exceptions are shown in a message box
' and swallowed, so any concepts already written before the failure keep their new values.
Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO

    '51 ISPT SA
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Projects the period's taxable pay (PGR1) to a monthly figure, computes tax, subsidy and
        ' credit from three rate tables on that figure, scales each back to the period's days, and
        ' splits the net into concept 51 (amount owed) or 51A (negative balance). Every result is
        ' overwritten by a captured amount where one exists.
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDiasPeriodo As Double = gPARAMS02.DiasProyecta '*** PARAMETRIZAR
            '**********************************************************************
            mDiasPeriodo = 30.4166 '*** Promedio mensual de días .... 365/12 = 30.42
            '**********************************************************************
            Dim base_med As Double
            Dim factor_subsidio As Double
            Dim factor_ispt_periodo As Double
            Dim gravado_periodo As Double
            Dim rTABLAS As System.Data.DataTable
            Dim subsi_periodo As Double
            Dim subsi_mensual As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim MargenGravar As Double
            Dim advalorem As Double
            Dim totalIsptSinSub As Double
            Dim isptpor30dias As Double
            Dim impuesto_base As Double
            Dim factor_sub_periofo As Double
            '******************************************************************************
            base_med = mCON("DNOM").Total + mCON("DPEND").Total
            '******************************************************************************
            isptpor30dias = mCON("PGR1").Total / base_med * mDiasPeriodo
            '*** Analiza si existe la captura del trabajador *****************************
            If mCON("PGR1").Cap1 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap1
                isptpor30dias = mCON("PGR1").Total / base_med * mDiasPeriodo
            ElseIf mCON("PGR1").Cap2 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap2
                isptpor30dias = mCON("PGR1").Total / base_med * mDiasPeriodo
            ElseIf mCON("PGR1").Cap3 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap3
                isptpor30dias = mCON("PGR1").Total / base_med * mDiasPeriodo
            End If
            ' With zero days the Double division above yields Infinity or NaN rather than an
            ' exception, so the projection is forced to 0 here so that the table lookups get a
            ' finite amount.
            If base_med = 0 Then isptpor30dias = 0
            '******************************************************************************
            '*** inicio bloque isptpor30dias = gravado (col1) ISPT (col3 DECLARADO ART 113) ***
            Dim objImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(isptpor30dias)
            Dim objSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(isptpor30dias)
            Dim objAdValorem As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(isptpor30dias)
            ' The three lookups all use the same monthly amount; each returned object supplies a
            ' lower limit, a fixed fee and a percentage (Excedente) that is divided by 100 to get
            ' a rate.
            LimiteInferior = objImp.LimiteInferior
            CuotaFija = objImp.CuotaFija
            MargenGravar = objImp.Excedente / 100.0
            ' Tax on the monthly amount is the excess over the lower limit times the rate, plus
            ' the fixed fee. Example: 12166.64 with limit 10000, rate 20% and fee 1000 gives
            ' 2166.64 * 0.2 + 1000 = 1433.33.
            advalorem = (isptpor30dias - LimiteInferior) * MargenGravar + CuotaFija
            ' Converts the monthly tax back to the period: 1433.33 / 30.4166 * 15 is about 706.85.
            ' IMP1 is only replaced by a capture when Capturado is set.
            mCON("IMP1").Total = advalorem / mDiasPeriodo * base_med
            If mCON("IMP1").Capturado Then
                If mCON("IMP1").Cap1 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap1
                ElseIf mCON("IMP1").Cap2 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap2
                ElseIf mCON("IMP1").Cap3 <> 0 Then
                    mCON("IMP1").Total = mCON("IMP1").Cap3
                End If
            End If
            '******************************************************************************
            '************* calculo del subsidio al empleo  (Col2) *************************
            '******************************************************************************
            LimiteInferior = objSubsidio.LimiteInferior
            CuotaFija = objSubsidio.CuotaFija
            factor_subsidio = objSubsidio.Excedente / 100.0
            ' MargenGravar still holds the rate read from the 113 table, multiplied here by the
            ' subsidy table's percentage. The unscaled subsidy is then multiplied by the global
            ' FactorSubcidio. SUBS gets the scaled part and SUBN gets the remainder, so together
            ' they equal the unscaled subsidy. Example: with FactorSubcidio 0.8, SUBS holds 80% of
            ' it and SUBN 20%.
            advalorem = ((isptpor30dias - LimiteInferior) * MargenGravar * factor_subsidio + CuotaFija) * gPARAMS02.FactorSubcidio
            '******************************************************************************
            mCON("SUBS").Total = advalorem / mDiasPeriodo * base_med
            '******************************************************************************
            '******************************************************************************
            '******************************************************************************
            mCON("SUBN").Total = (((isptpor30dias - LimiteInferior) * MargenGravar * factor_subsidio + CuotaFija - advalorem) / mDiasPeriodo) * base_med
            '******************************************************************************
            '******************************************************************************
            '******************************************************************************
            impuesto_base = objAdValorem.CuotaFija '*** Ad Valorem
            ' The credit uses only the fixed fee from the third table with no excess term,
            ' prorated to the period's days like IMP1. Its capture check is not gated by
            ' Capturado.
            mCON("CRED").Total = impuesto_base / mDiasPeriodo * base_med
            If mCON("CRED").Cap1 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap1
            ElseIf mCON("CRED").Cap2 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap2
            ElseIf mCON("CRED").Cap3 <> 0 Then
                mCON("CRED").Total = mCON("CRED").Cap3
            End If
            '*** fin pirametrizacion 30 dias y periodo mas largo **************************
            '************* calculo del asunto (col3-col2-col1) ****************************
            factor_sub_periofo = mCON("IMP1").Total - (mCON("SUBS").Total + mCON("CRED").Total)
            If factor_sub_periofo > 0 Then
                mCON("51").Total = factor_sub_periofo
                mCON("51A").Total = 0.0
            Else
                mCON("51").Total = 0.0
                mCON("51A").Total = factor_sub_periofo
            End If
            ' Captures on 51 and 51A are applied independently after the split, so a captured 51
            ' does not clear a calculated 51A. 51A's capture below is applied even without
            ' Capturado set.
            If mCON("51").Capturado Then
                If mCON("51").Cap1 <> 0 Then
                    mCON("51").Total = mCON("51").Cap1
                ElseIf mCON("51").Cap2 <> 0 Then
                    mCON("51").Total = mCON("51").Cap2
                ElseIf mCON("51").Cap3 <> 0 Then
                    mCON("51").Total = mCON("51").Cap3
                End If
            End If

            '*** Solucion capturado CAP1 por usuario (2017.08.25)
            If mCON("51A").Cap1 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap1
            ElseIf mCON("51A").Cap2 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap2
            ElseIf mCON("51A").Cap3 <> 0 Then
                mCON("51A").Total = mCON("51A").Cap3
            End If

        Catch ex As Exception
            ' The worker's Clave in the message identifies which worker failed. Processing
            ' continues with whatever totals were already written.
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    '51X REGLAMENTO_86_
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For each of concepts 30, 21 and 29 whose Reglamento is 86, taxes the payment at the
        ' marginal rate it adds to a monthly salary. The three results are summed into 51B. For an
        ' annual special period, the method also clears the ordinary tax concepts.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSDO_BASE As Double
            Dim mSDI_ART As Double
            Dim mSDI_AGUINALDO As Double
            Dim mSDI_VACACIONES As Double
            Dim mISPT_BASE As Double
            Dim mISPT_ART As Double
            Dim mISPT_AGUINALDO As Double
            Dim mISPT_VACACIONES As Double
            Dim mBASE_ART_INTEGRADO As Double
            Dim mFACTOR_ART As Double
            Dim mPROP_ART As Double
            Dim mbase_aguinaldo_integrado As Double
            Dim mfactor_aguinaldo As Double
            Dim mprop_aguinaldo As Double
            Dim mbase_vacaciones_integrado As Double
            Dim mfactor_vacaciones As Double
            Dim mprop_vacaciones As Double
            Dim mISPT_FINAL_Art As Double
            Dim mISPT_FINAL_Agu As Double
            Dim mISPT_FINAL_Vac As Double
            Dim mSDI As Double
            Dim mDiasQuinquenio As Integer
            Dim rImp_1 As New CLS_IMPUESTOS
            Dim rImp_2 As New CLS_IMPUESTOS
            Dim rImp_3 As New CLS_IMPUESTOS
            '*********************************************************
            mISPT_FINAL_Art = 0.0
            mISPT_FINAL_Agu = 0.0
            mISPT_FINAL_Vac = 0.0
            mDiasQuinquenio = 30
            ' The monthly salary is the daily wage times 30. Its tax from rImp_1 is computed once
            ' and serves as the baseline that all three incremental calculations subtract.
            mSDI = mTRABAJADOR.SueldoDiario * mDiasQuinquenio
            rImp_1.CalculoReglamento113SinSubsEmp_(mSDI)
            '*********************************************************************************
            '*** art
            '*********************************************************************************
            If mCON("30").Reglamento = 86 Then
                If mCON("51B").Capturado Then
                    mISPT_FINAL_Art = mCON("51B").Cap1
                Else
                    ' The gravado part of 30 is its total minus the exempt EX30. It is spread as a
                    ' 30-day share of a 365-day year.
                    mSDO_BASE = mCON("30").Total - mCON("EX30").Total
                    mSDI_ART = mSDO_BASE / 365 * mDiasQuinquenio
                    mBASE_ART_INTEGRADO = mSDI + mSDI_ART
                    rImp_2.CalculoReglamento113SinSubsEmp_(mBASE_ART_INTEGRADO)
                    ' Incremental method example: SueldoDiario 200 gives 6000. A gravado of 3650
                    ' adds 300, giving 6300. If tax on 6300 is 500 and tax on 6000 is 450, the
                    ' increment is 50. The factor 50 / 300 = 0.1667 applied to 3650 gives 608.33.
                    mISPT_BASE = rImp_2.ISPT - rImp_1.ISPT
                    If mSDI_ART <> 0 Then
                        ' The zero check prevents dividing by a zero monthly share when the
                        ' gravado part is 0.
                        mFACTOR_ART = mISPT_BASE / mSDI_ART
                        mISPT_FINAL_Art = mSDO_BASE * mFACTOR_ART
                    Else
                        mISPT_FINAL_Art = 0.0
                    End If
                    '*********************************************************************************
                    If (mCON("890Z").Capturado Or mCON("590Z").Capturado) And (mCON("890Z").Cap1 <> 0 Or mCON("590Z").Cap1 <> 0) Then
                        mISPT_FINAL_Art = 0.0
                    End If
                    '*********************************************************************************
                End If
            Else
                mISPT_FINAL_Art = 0.0
            End If
            '*********************************************************************************
            '*** Aguinaldo
            '*********************************************************************************
            If mCON("21").Reglamento = 86 Then
                ' Aguinaldo follows the same incremental method, subtracting its exempt EX21 part
                ' first.
                mSDO_BASE = mCON("21").Total - mCON("EX21").Total
                mSDI_AGUINALDO = mSDO_BASE / 365 * mDiasQuinquenio
                mbase_aguinaldo_integrado = mSDI + mSDI_AGUINALDO
                rImp_3.CalculoReglamento113SinSubsEmp_(mbase_aguinaldo_integrado)
                mISPT_BASE = rImp_3.ISPT - rImp_1.ISPT
                If mSDI_AGUINALDO <> 0 Then
                    mfactor_aguinaldo = mISPT_BASE / mSDI_AGUINALDO
                    mISPT_FINAL_Agu = mSDO_BASE * mfactor_aguinaldo
                Else
                    mISPT_FINAL_Agu = 0.0
                End If
            Else
                mISPT_FINAL_Agu = 0.0
            End If
            '*********************************************************************************
            '*** vacaciones
            '*********************************************************************************
            If mCON("29").Reglamento = 86 Then
                ' Vacaciones uses the whole total of 29 with no exempt part subtracted. rImp_3 is
                ' recalculated here, which is safe only because the aguinaldo result from rImp_3
                ' was already consumed above.
                mSDO_BASE = mCON("29").Total
                mSDI_VACACIONES = mSDO_BASE / 365 * mDiasQuinquenio
                mbase_vacaciones_integrado = mSDI + mSDI_VACACIONES
                rImp_3.CalculoReglamento113SinSubsEmp_(mbase_vacaciones_integrado)
                mISPT_BASE = rImp_3.ISPT - rImp_1.ISPT
                If mSDI_VACACIONES <> 0 Then
                    mfactor_vacaciones = mISPT_BASE / mSDI_VACACIONES
                    mISPT_FINAL_Vac = mSDO_BASE * mfactor_vacaciones
                Else
                    mISPT_FINAL_Vac = 0.0
                End If
            Else
                mISPT_FINAL_Vac = 0.0
            End If
            '***********************************************************************************
            '*** ART_140 RLISR
            '***********************************************************************************
            If mCON("51B").Capturado Then
                ' When 51B is captured, its Cap1 becomes the total, and the three calculated
                ' amounts are not used.
                mCON("51B").Total = mCON("51B").Cap1
            Else
                ' A negative sum, possible when an incremental tax comes out below the baseline,
                ' is clamped to zero.
                mCON("51B").Total = mISPT_FINAL_Art + mISPT_FINAL_Agu + mISPT_FINAL_Vac
                If mCON("51B").Total < 0 Then mCON("51B").Total = 0.0
            End If
            '***********************************************************************************
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then '*** Si es ANUAL
                mCON("51A").Total = 0.0
                mCON("51").Total = 0.0
                mCON("IMP1").Total = 0.0
                mCON("CRED").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_030.d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    '51XX REGLAMENTO_79_
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 51C as PGR3 times the worker's effective tax rate on one calendar month
        ' of salary, unless 51C is captured. A negative result moves to concept 800 as a positive
        ' amount.
        Try
            With mCONCEPTOS("51C")
                If .Capturado Then
                    ' A captured 51C with all three captures at zero yields a total of 0 rather
                    ' than a calculated amount.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else

                        .Total = 0.0

                    End If
                Else
                    ' Uses the actual length of the month the period starts in, for example 28,
                    ' 29, 30 or 31, not a fixed 30.
                    Dim mDIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mSDI_MES As Double = mTRABAJADOR.SueldoDiario * mDIAS

                    Dim rImpuestos As New CLS_IMPUESTOS

                    rImpuestos.CalculoReglamento113SinSubsEmp_(mSDI_MES)

                    ' Effective rate on the monthly salary. Example: SueldoDiario 300 over 31 days
                    ' gives 9300, and a tax of 800 gives 0.0860; applied to a PGR3 of 5000 that is
                    ' 430. A zero SueldoDiario leaves the rate at 0.
                    Dim mFAJI As Double = 0
                    If mSDI_MES <> 0 Then mFAJI = rImpuestos.ISPT / mSDI_MES

                    '**************************************************************************************************
                    Dim mBASE_GRAVADA_REPARTO As Double = mCONCEPTOS("PGR3").Total
                    '**************************************************************************************************
                    Dim mISPT_REPARTO As Double = mBASE_GRAVADA_REPARTO * mFAJI
                    '**************************************************************************************************
                    If mISPT_REPARTO < 0 Then  '*** Cambios para modificar parametrizacion ..... ago 17 de 2006
                        ' A negative amount is written to 800 as its absolute value and 51C is
                        ' left at 0, so only one of the two carries the amount. A non-negative
                        ' result is written to 51C, and 800 is left unchanged.
                        mCONCEPTOS("800").Total = mISPT_REPARTO * -1 '*** 37 SALDO A FAVOR = ISPT ("500")
                        .Total = 0.0
                    Else
                        .Total = mISPT_REPARTO
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Consumes a captured annual adjustment on 51D by routing its Cap1 by sign. A negative Cap1
    ''' goes to 890Z as a positive total, and a positive Cap1 goes to 590Z. Example: Cap1 -250 sets
    ''' 890Z to 250, and Cap1 400 sets 590Z to 400.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Only Total of the target concept is set, overwriting any previous value
                        ' there. Cap2 and Cap3 of 51D are never routed.
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If


                    ' Clearing every field and the Capturado flag means the capture is used once;
                    ' a second call in the same run finds nothing captured and changes nothing.
                    mCONCEPTOS("51D").Cap1 = 0.0
                    mCONCEPTOS("51D").Cap2 = 0.0
                    mCONCEPTOS("51D").Cap3 = 0.0
                    mCONCEPTOS("51D").Total = 0.0
                    mCONCEPTOS("51D").Exento = 0.0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function


    '51B AJUSTE ISPT SA
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Replaces 51B's total with the first nonzero capture, checked without Capturado. If all
        ' three captures are zero, the total left by earlier formulas such as d_51x_REGLAMENTO_86_
        ' stays.
        Try
            Dim prm = mCONCEPTOS '*** Conceptos
            '----------------------------------------------------------
            If prm("51B").Cap1 <> 0 Then
                prm("51B").Total = prm("51B").Cap1
            ElseIf prm("51B").Cap2 <> 0 Then
                prm("51B").Total = prm("51B").Cap2
            ElseIf prm("51B").Cap3 <> 0 Then
                prm("51B").Total = prm("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    '51c AJUSTE_CREDITO_
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets 51C from its Cap1 when captured, otherwise deducts from outstanding 51C balances in
        ' the saldos collection.
        Try
            ' When captured, only Cap1 counts; a zero Cap1 gives 0 even if Cap2 or Cap3 are set.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1

                Else
                    mCONCEPTOS("51C").Total = 0.0

                End If
            Else
                '************************************************************************************************
                '*** 12.05.2005
                '************************************************************************************************
                If mSALDOS IsNot Nothing Then
                    ' With no saldos collection, 51C's total is left as it was.
                    Dim rSALDOS As CLS_SALDOS
                    For Each rSALDOS In mSALDOS
                        If rSALDOS.ClaveConcepto = "51C" Then
                            ' mREF is what would remain after this period's deduction. If it stays
                            ' positive, the full Descuento is taken and mREF is kept as the
                            ' balance. Otherwise only the remaining Saldo is taken and the balance
                            ' drops to 0. Example: Saldo 1000, Descuento 300 adds 300 and leaves
                            ' 700. Saldo 200, Descuento 300 adds 200 and leaves 0.
                            Dim mREF As Double = rSALDOS.Saldo - rSALDOS.Descuento
                            ' The += adds onto whatever 51C already holds. With several matching
                            ' saldo records the amounts accumulate, but Saldo keeps only the last
                            ' record's remainder. IIf evaluates both branches and returns Object,
                            ' converted to Double on assignment.
                            mCONCEPTOS("51C").Total += IIf(mREF > 0, rSALDOS.Descuento, rSALDOS.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mREF > 0, mREF, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Replaces 51E's total with the first nonzero of Cap1, Cap2, Cap3 without checking Capturado.
    ''' With all three zero, the existing total is kept.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then '*** cap1 
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then '*** cap2 ESPECIAL 1
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then '*** cap3 ESPECIAL 2 (equivalente a cap1 )
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try

    End Function


    '51B_ISR_RLISR_ART_148142_
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51B takes Cap1 even if it is 0; otherwise the total is kept. Exento and
        ' Gravado are always cleared, so this concept never adds to the exempt or taxable bases.
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1

                .Item("51B").Exento = 0.0
                .Item("51B").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try

    End Function

    '51C_ISR_INDEM_
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule for 51C: a captured Cap1 replaces the total, and Exento and Gravado are zeroed
        ' on every call.
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1

                .Item("51C").Exento = 0.0
                .Item("51C").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try

    End Function

    '51D_ISR_AJUSTE_ANUAL_
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule for 51D. It overwrites only Total, so it has no effect once
        ' d_51D_AjusteAnualIspt has already cleared the capture flag.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1

                .Item("51D").Exento = 0.0
                .Item("51D").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function

    '51E_AJUSTE_MES_ANT_SUBS_EMPLEO_
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule for 51E. Unlike d_51E_ComplementoSubsidioEmpleo, only Cap1 is read, and only
        ' when Capturado is set.
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1

                .Item("51E").Exento = 0.0
                .Item("51E").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function

    '51G_ISR_HONORARIOS_
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The fee withholding 51G is 10% of 01A's total. Example: 01A 10000 gives 1000. The result
        ' is not gated by any capture, and Exento and Gravado are left untouched.
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim rTABLAS As System.Data.DataTable
            Dim mISR_FACTOR As Double
            Dim mISR_GRAVADO As Double
            Dim mISR_MES As Double
            Dim mISR_CUOTA_FIJA As Double
            Dim mISR_LIMITE_INFERIOR As Double
            Dim mISR_SOBRE_EXCEDENTE As Double
            Dim mAGUINALDO_DIARIO_GRAVADO As Double
            Dim mAGUINALDO_GRAVADO_ISR As Double
            Dim mAGUINALDO_EXENTO_IMSS As Double
            Dim mVACACIONES_DIARIO_GRAVADO As Double
            Dim mVACACIONES_GRAVADO_ISR As Double
            Dim mVACACIONES_EXENTO_IMSS As Double
            Dim mBAS_5 As Double  '*** BASE 5
            Dim mBAS_6 As Double  '*** BASE 6 = base 5 X 10 %
            Dim m_Honorarios_Base_Honorarios As Double
            Dim objImp As CLS_TABLAS_IMPUESTOS
            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mMargenSobreExcedente As Double
            Dim mIMPUESTO_mensual As Double
            Dim mIMPUESTO_diario As Double
            Dim mIMPUESTO_periodo As Double

            mBAS_5 = mCON("01A").Total
            mBAS_6 = mBAS_5 * 0.1
            mCON("51G").Total = mBAS_6


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try

    End Function

    '51H_ISR_RET_HON_ASIMILABL_
    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule for 51H: a captured Cap1 replaces the total, and Exento and Gravado are
        ' zeroed.
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1

                .Item("51H").Exento = 0.0
                .Item("51H").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try

    End Function

    '51I_AJUSTE_MENSUAL_SUBSIDIO_E_
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule for 51I: a captured Cap1 replaces the total, and Exento and Gravado are
        ' zeroed.
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1

                .Item("51I").Exento = 0.0
                .Item("51I").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try

    End Function

    '51J_IVA_CAUSADO_HONORARIOS_
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uncaptured, 51J is 16% of 01A with the sign reversed. Example: 01A 10000 gives -1600.
        ' This total feeds d_51F_IVA_RETENIDO_, so this method must run first.
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0.0
                .Item("51J").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try

    End Function

    '51F_IVA_RETENIDO_
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uncaptured, 51F is two thirds of 51J with the sign reversed. Example: 51J -1600 gives
        ' 1066.67. A captured 51J therefore drives this amount through its Cap1.
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2.0 * -1
                End If

                .Item("51F").Exento = 0.0
                .Item("51F").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try

    End Function


End Class
