' Payroll withholding formulas: each method reads and writes entries of a shared concept
' collection keyed by code, such as "IMP1", "51" and "51C", and sets Total, Saldo, Exento, Gravado
' or the capture fields in place. The return value is always Nothing because no method has a
' Return statement. When an entry is marked Capturado, or has a nonzero Cap1, Cap2 or Cap3, that
' captured value usually replaces the computed result, with Cap1 taking precedence, then Cap2,
' then Cap3. Call order matters because methods read each other's output. d_51F_IVA_RETENIDO_
' reads "51J", d_51x_REGLAMENTO_86_ reads "890Z" and "590Z" and clears totals set by
' d_51_ISPT_SA_, and several methods write "51C", so the last one called decides its value. Each
' method catches its own exceptions and shows them in a MessageBox without rethrowing, which can
' leave the collection partly updated.
Imports LORVAVEX.BUSINESS
Imports Minetra.BaseDatos
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO
    ''' <summary>
    ''' Projects the period's PGR1 amount onto a month of 30.4166 days and applies the 113, 114 and
    ''' 115 tables to that monthly base. It then prorates the tax, subsidy and credit back to the
    ''' worked days (DNOM plus DPEND) and nets them into "51" (amount to withhold) or "51A"
    ''' (negative balance).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim MILOCAL As CLS_TRABAJADORc
            MILOCAL = mTRABAJADOR
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MIPERIODO As CLS_PERIODO = mPERIODO

            Dim tDIAS As Double
            Dim mSueldoBase As Double
            Dim mLimInferior As Double
            Dim mTasaExc As Double
            Dim mLimSuperior As Double
            Dim mCuotaFija As Double
            Dim mRazon As Double
            Dim mExcedente As Double
            Dim mLimInferiorSub As Double
            Dim mCuotaFijaSub As Double
            Dim mExcedenteSub As Double
            Dim mSubcidio As Double
            Dim mCredito As Double
            Dim mImpuestosCausados As Double

            ' The parameter value is immediately replaced by the fixed 30.4166 below, so every
            ' proration in this method uses that constant.
            tDIAS = gPARAMS02.DiasProyecta

            'Entre 365 entre 12 = 30.4166
            tDIAS = 30.4166

            ' Monthly base is PGR1 per worked day times 30.4166. For example, PGR1 1400 over 7
            ' days gives 1400 / 7 * 30.4166 = 6083.32. If DNOM plus DPEND is zero, the Double
            ' division yields infinity or NaN instead of throwing.
            mSueldoBase = MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total
            mSueldoBase = MICOLECTION("PGR1").Total / mSueldoBase * tDIAS
            ' A nonzero capture permanently overwrites PGR1.Total in the collection, Cap1 first,
            ' then Cap2, then Cap3, and the base is recomputed from it. Capturado is not checked
            ' here.
            If MICOLECTION("PGR1").Cap1 <> 0.0 Then
                MICOLECTION("PGR1").Total = MICOLECTION("PGR1").Cap1
                mSueldoBase = MICOLECTION("PGR1").Total / (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total) * tDIAS
            ElseIf MICOLECTION("PGR1").Cap2 <> 0.0 Then
                MICOLECTION("PGR1").Total = MICOLECTION("PGR1").Cap2
                mSueldoBase = MICOLECTION("PGR1").Total / (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total) * tDIAS
            ElseIf MICOLECTION("PGR1").Cap3 <> 0.0 Then
                MICOLECTION("PGR1").Total = MICOLECTION("PGR1").Cap3
                mSueldoBase = MICOLECTION("PGR1").Total / (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total) * tDIAS
            End If

            Dim mTI_113 As CLS_TABLAS_IMPUESTOS
            Dim mTI_SUBSI As CLS_TABLAS_IMPUESTOS
            Dim mTI_CRED As CLS_TABLAS_IMPUESTOS

            ' All three table rows are chosen by the same monthly base, so every later formula
            ' works on monthly figures until they are prorated back.
            mTI_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoBase)
            mTI_SUBSI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoBase)
            mTI_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoBase)


            'Calculo de impuesto
            mLimInferior = mTI_113.LimiteInferior
            mCuotaFija = mTI_113.CuotaFija
            mExcedente = mTI_113.Excedente
            ' The table stores the rate as a percentage, so 10 becomes 0.10.
            mExcedente = mExcedente / 100

            'Verificando el calculo del impuesto
            mImpuestosCausados = (((mSueldoBase) - mLimInferior) * mExcedente) + mCuotaFija
            ' Tax is excess over the lower limit times the rate, plus the fixed fee. For example,
            ' with a base of 6083.32, a limit of 5000, a rate of 0.10 and a fee of 300, the tax is
            ' 408.33 per month. Prorated as 408.33 / 30.4166 * 7, that is about 93.97 for IMP1.
            MICOLECTION("IMP1").Total = mImpuestosCausados / tDIAS * (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total)

            ' For IMP1 a captured value replaces the computed tax only when the entry is flagged
            ' Capturado.
            If MICOLECTION("IMP1").Capturado Then
                If MICOLECTION("IMP1").Cap1 <> 0.0 Then
                    MICOLECTION("IMP1").Total = MICOLECTION("IMP1").Cap1
                ElseIf MICOLECTION("IMP1").Cap2 <> 0.0 Then
                    MICOLECTION("IMP1").Total = MICOLECTION("IMP1").Cap2
                ElseIf MICOLECTION("IMP1").Cap3 <> 0.0 Then
                    MICOLECTION("IMP1").Total = MICOLECTION("IMP1").Cap3
                End If
            End If

            'Calculo del subsidio
            mLimInferiorSub = mTI_SUBSI.LimiteInferior
            mCuotaFijaSub = mTI_SUBSI.CuotaFija
            mExcedenteSub = mTI_SUBSI.Excedente
            mExcedenteSub = mExcedenteSub / 100

            'Obtenemos el subsidio
            mSubcidio = (((mSueldoBase) - mLimInferiorSub) * mExcedente * mExcedenteSub + mCuotaFijaSub) * gPARAMS02.FactorSubcidio

            MICOLECTION("SUBS").Total = mSubcidio / (tDIAS) * (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total)
            ' SUBN takes the same gross subsidy term minus the scaled subsidy, so SUBS plus SUBN
            ' always equals the unscaled subsidy prorated to the worked days.
            MICOLECTION("SUBN").Total = (((mSueldoBase) - mLimInferiorSub) * mExcedente * mExcedenteSub + mCuotaFijaSub - mSubcidio) / (tDIAS) * (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total)

            'Calculo de credito al salario
            mCredito = mTI_CRED.CuotaFija
            ' Only the fixed fee of the 115 row counts as credit, prorated like the tax.
            MICOLECTION("CRED").Total = mCredito / (tDIAS) * (MICOLECTION("DNOM").Total + MICOLECTION("DPEND").Total)
            ' Unlike IMP1, CRED takes a nonzero capture even when Capturado is false.
            If MICOLECTION("CRED").Cap1 <> 0.0 Then
                MICOLECTION("CRED").Total = MICOLECTION("CRED").Cap1
            ElseIf MICOLECTION("CRED").Cap2 <> 0.0 Then
                MICOLECTION("CRED").Total = MICOLECTION("CRED").Cap2
            ElseIf MICOLECTION("CRED").Cap3 <> 0.0 Then
                MICOLECTION("CRED").Total = MICOLECTION("CRED").Cap3
            End If

            Dim tISRRet As Double

            'NOS VA DAR EL ISR A PAGAR SEMANAL
            tISRRet = (MICOLECTION("IMP1").Total - (MICOLECTION("SUBS").Total + MICOLECTION("CRED").Total))
            ' A positive net goes to "51" and a zero or negative net goes to "51A", kept with its
            ' negative sign. For example, IMP1 93.97 with SUBS 0 and CRED 100 gives 51 = 0 and 51A
            ' = -6.03.
            If tISRRet > 0.0 Then  ''ISR
                MICOLECTION("51").Total = tISRRet
                MICOLECTION("51A").Total = 0.0
            Else
                MICOLECTION("51").Total = 0.0
                MICOLECTION("51A").Total = tISRRet
            End If
            ' "51" honours captures only when Capturado is set, while "51A" below honours any
            ' nonzero capture.
            If MICOLECTION("51").Capturado Then
                If MICOLECTION("51").Cap1 <> 0.0 Then
                    MICOLECTION("51").Total = MICOLECTION("51").Cap1
                ElseIf MICOLECTION("51").Cap2 <> 0.0 Then
                    MICOLECTION("51").Total = MICOLECTION("51").Cap2
                ElseIf MICOLECTION("51").Cap3 <> 0.0 Then
                    MICOLECTION("51").Total = MICOLECTION("51").Cap3
                End If
            End If

            If MICOLECTION("51A").Cap1 <> 0.0 Then
                MICOLECTION("51A").Total = MICOLECTION("51A").Cap1
            ElseIf MICOLECTION("51A").Cap2 <> 0.0 Then
                MICOLECTION("51A").Total = MICOLECTION("51A").Cap2
            ElseIf MICOLECTION("51A").Cap3 <> 0.0 Then
                MICOLECTION("51A").Total = MICOLECTION("51A").Cap3
            End If


        Catch ex As Exception
            ' Only the worker's Clave and the exception text are reported; totals written before
            ' the failure stay in the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the extra ISR caused by the "30", "21" and "29" payments when their Reglamento is
    ''' 86. For each one it adds the monthly share of the taxable amount to a 30-day salary base,
    ''' takes the tax difference per peso of that share, and applies that marginal rate to the whole
    ''' taxable amount. The parts are summed into "51B".
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim myISRSinIndem As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim myISRConIndem30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim myISRConIndem21 As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            Dim mColeccion As CLS_COLLECTION_CONCEPTOS

            Dim mIsPart30 As Double
            Dim mIsPart21 As Double
            Dim mIsPart29 As Double

            Dim mBaseCalISR As Double
            Dim mDias30 As Integer

            mColeccion = mCONCEPTOS


            mIsPart29 = 0
            mIsPart30 = 0
            mIsPart21 = 0
            mDias30 = 30

            ' The reference base is always 30 days of daily salary, independent of the period's
            ' actual length.
            mBaseCalISR = mTRABAJADOR.SueldoDiario * mDias30

            ' Tax on the base alone; each payment's effect is measured as the difference from this
            ' figure.
            myISRSinIndem.CalculoReglamento113SinSubsEmp_(mBaseCalISR)

            Dim myBase30 As Double
            Dim myZBase30 As Double
            Dim myBase29 As Double

            Dim myBase21 As Double
            Dim myZBase21 As Double
            Dim myBase21ISR As Double

            Dim myDifISR As Double
            Dim myFactor As Double

            'Complemento de ISR indem 30
            If mColeccion.Item("30").Reglamento = 86 Then
                ' When 51B is captured, its Cap1 becomes the "30" part directly and no calculation
                ' is done for it.
                If mColeccion.Item("51B").Capturado Then
                    mIsPart30 = mColeccion.Item("51B").Cap1
                Else
                    ' Only the non-exempt part of "30" (its Total minus EX30) is taxed.
                    myBase30 = mColeccion.Item("30").Total - mColeccion.Item("EX30").Total

                    ' Monthly share of the payment is amount / 365 * 30. For example, 37000
                    ' taxable gives 3041.10, which is added to a base of 9000 (daily salary 300)
                    ' for 12041.10.
                    myZBase30 = myBase30 / 365 * mDias30

                    myBase29 = mBaseCalISR + myZBase30

                    myISRConIndem30.CalculoReglamento113SinSubsEmp_(myBase29)

                    myDifISR = myISRConIndem30.ISPT - myISRSinIndem.ISPT

                    If myZBase30 <> 0.0 Then
                        ' Effective marginal rate of the payment. If the tax rises by 608.22 on a
                        ' share of 3041.10, the factor is 0.2, and the "30" part is 37000 * 0.2 =
                        ' 7400.
                        myFactor = myDifISR / myZBase30

                        mIsPart30 = myBase30 * myFactor
                    Else
                        mIsPart30 = 0.0
                    End If

                    ' The "30" part is dropped when either 890Z or 590Z is captured and either of
                    ' them has a nonzero Cap1. These are the entries set from an annual adjustment
                    ' capture.
                    If (mCONCEPTOS("890Z").Capturado Or mCONCEPTOS("590Z").Capturado) And (mCONCEPTOS("890Z").Cap1 <> 0.0 Or mCONCEPTOS("590Z").Cap1 <> 0.0) Then
                        mIsPart30 = 0.0
                    End If

                End If
            Else
                mIsPart30 = 0.0
            End If

            ' Same marginal-rate method for "21", using EX21 as its exemption. The 29 block below
            ' reuses these working variables.
            If mColeccion.Item("21").Reglamento = 86 Then
                myBase21 = mColeccion.Item("21").Total - mColeccion.Item("EX21").Total

                myZBase21 = myBase21 / 365 * mDias30

                myBase21ISR = mBaseCalISR + myZBase21

                myISRConIndem21.CalculoReglamento113SinSubsEmp_(myBase21ISR)

                myDifISR = myISRConIndem21.ISPT - myISRSinIndem.ISPT

                If myZBase21 <> 0.0 Then
                    myFactor = myDifISR / myZBase21

                    mIsPart21 = myBase21 * myFactor
                Else
                    mIsPart21 = 0.0
                End If
            Else
                mIsPart21 = 0.0
            End If

            ' "29" uses its full Total with no exempt amount subtracted. Its tax object is
            ' recalculated, so the earlier "21" result in it is overwritten.
            If mColeccion.Item("29").Reglamento = 86 Then
                myBase21 = mColeccion.Item("29").Total

                myZBase21 = myBase21 / 365 * mDias30

                myBase21ISR = mBaseCalISR + myZBase21

                myISRConIndem21.CalculoReglamento113SinSubsEmp_(myBase21ISR)

                myDifISR = myISRConIndem21.ISPT - myISRSinIndem.ISPT

                If myZBase21 <> 0.0 Then
                    myFactor = myDifISR / myZBase21

                    mIsPart29 = (myBase21 * myFactor)
                Else
                    mIsPart29 = 0.0
                End If
            Else
                mIsPart29 = 0.0
            End If


            ' A captured 51B takes Cap1 only. Otherwise the three parts are summed and a negative
            ' sum is floored at zero.
            If mColeccion.Item("51B").Capturado = True Then
                mColeccion.Item("51B").Total = mColeccion.Item("51B").Cap1
            Else
                mColeccion.Item("51B").Total = 0.0
                mColeccion.Item("51B").Total = mIsPart30 + mIsPart21 + mIsPart29
                If mColeccion.Item("51B").Total < 0.0 Then
                    mColeccion.Item("51B").Total = 0.0
                End If
            End If

            ' In periods that are IsEspecial but not IsEspecial2, the ordinary withholding written
            ' by d_51_ISPT_SA_ is cleared. This therefore has effect only if that method ran
            ' earlier.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mColeccion.Item("51A").Total = 0.0
                mColeccion.Item("51").Total = 0.0
                mColeccion.Item("IMP1").Total = 0.0
                mColeccion.Item("CRED").Total = 0.0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "51C" either from its capture or from an effective-rate calculation. The effective
    ''' rate is the monthly tax on a full month of daily salary divided by that base, and it is
    ''' applied to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDIASMES As Integer
        Dim mBASECALCULO As Double
        Dim mBASECALCULO_PGR3 As Double
        Dim mFACTOR_CALCULO As Double = 0.0
        Dim mIMPUESTO As Double
        Dim mImpuestos As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            Dim mISPT_MES_ACTUAL As CLS_CONCEPTO

            mISPT_MES_ACTUAL = mCONCEPTOS("51C")

            ' When captured, the first nonzero of Cap1, Cap2 or Cap3 is used, or zero when all are
            ' zero.
            If mISPT_MES_ACTUAL.Capturado = True Then
                If mISPT_MES_ACTUAL.Cap1 <> 0.0 Then
                    mISPT_MES_ACTUAL.Total = mISPT_MES_ACTUAL.Cap1
                ElseIf mISPT_MES_ACTUAL.Cap2 <> 0.0 Then
                    mISPT_MES_ACTUAL.Total = mISPT_MES_ACTUAL.Cap2
                ElseIf mISPT_MES_ACTUAL.Cap3 <> 0.0 Then
                    mISPT_MES_ACTUAL.Total = mISPT_MES_ACTUAL.Cap3
                Else
                    mISPT_MES_ACTUAL.Total = 0.0
                End If
            Else
                ' The month used is the one holding the period's start date, so a period crossing
                ' months uses the first month's length.
                mDIASMES = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), _
               Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                mBASECALCULO = mTRABAJADOR.SueldoDiario * mDIASMES

                mImpuestos.CalculoReglamento113SinSubsEmp_(mBASECALCULO)
                ' For example, in a 31-day month with daily salary 200, the base is 6200. A tax of
                ' 620 gives a factor of 0.10, and PGR3 1500 then yields 150.
                mFACTOR_CALCULO = mImpuestos.ISPT / mBASECALCULO

                mBASECALCULO_PGR3 = mCONCEPTOS("PGR3").Total

                mIMPUESTO = mBASECALCULO_PGR3 * mFACTOR_CALCULO

                ' A negative result is moved to "800" as a positive amount and "51C" is set to
                ' zero. A result of zero or more stays in "51C".
                If mIMPUESTO < 0.0 Then
                    mCONCEPTOS("800").Total = (mIMPUESTO * -1)
                    mISPT_MES_ACTUAL.Total = 0.0
                Else
                    mISPT_MES_ACTUAL.Total = mIMPUESTO
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consumes a captured "51D" annual adjustment. A negative Cap1 becomes a positive total in
    ''' "890Z" and a positive Cap1 goes to "590Z". Afterwards "51D" is fully reset and uncaptured,
    ''' so a second call on the same collection does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mAJUSTEANUAL As CLS_CONCEPTO
            mAJUSTEANUAL = mCONCEPTOS("51D")
            If mAJUSTEANUAL.Capturado = True Then
                If mAJUSTEANUAL.Cap1 <> 0.0 Then
                    If mAJUSTEANUAL.Cap1 < 0.0 Then
                        mCONCEPTOS("890Z").Total = (mAJUSTEANUAL.Cap1 * -1)
                    ElseIf mAJUSTEANUAL.Cap1 > 0.0 Then
                        mCONCEPTOS("590Z").Total = mAJUSTEANUAL.Cap1
                    End If
                End If

                mCONCEPTOS("51D").Cap1 = 0.0
                mCONCEPTOS("51D").Cap2 = 0.0
                mCONCEPTOS("51D").Cap3 = 0.0
                mCONCEPTOS("51D").Total = 0.0
                mCONCEPTOS("51D").Exento = 0.0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 or Cap3 as the 51B total whether or not Capturado is
    ''' set. With no capture, Total is left as it was.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If MICOLECTION("51B").Cap1 <> 0.0 Then
                MICOLECTION("51B").Total = MICOLECTION("51B").Cap1
            ElseIf MICOLECTION("51B").Cap2 <> 0.0 Then
                MICOLECTION("51B").Total = MICOLECTION("51B").Cap2
            ElseIf MICOLECTION("51B").Cap3 <> 0.0 Then
                MICOLECTION("51B").Total = MICOLECTION("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, applies carried-over "51C" balances from the saldos collection by adding
    ''' to the existing Total rather than replacing it.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0.0
                End If
            Else
                Dim tSaldo As Double
                Dim mSALDO As CLS_SALDOS
                If mSALDOS IsNot Nothing Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Saldo minus Descuento is what remains after this period's
                            ' installment.
                            tSaldo = mSALDO.Saldo - mSALDO.Descuento   'Registro del saldo del periodo anterior
                            ' If something remains, only the installment is charged and the
                            ' remainder is carried as Saldo. For example, Saldo 500 with Descuento
                            ' 200 charges 200 and leaves 300, while Saldo 150 with Descuento 200
                            ' charges 150 and leaves 0. Each matching record adds to Total, but
                            ' Saldo keeps only the last match.
                            mCONCEPTOS("51C").Total += IIf(tSaldo > 0.0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(tSaldo > 0.0, CDbl(tSaldo), CInt(0))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture precedence as d_51B_AJUSTE_ISPT_, applied to "51E".
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If MICOLECTION("51E").Cap1 <> 0.0 Then
                MICOLECTION("51E").Total = MICOLECTION("51E").Cap1
            ElseIf MICOLECTION("51E").Cap2 <> 0.0 Then
                MICOLECTION("51E").Total = MICOLECTION("51E").Cap2
            ElseIf MICOLECTION("51E").Cap3 <> 0.0 Then
                MICOLECTION("51E").Total = MICOLECTION("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method and the similar ones below take Cap1 only when the entry is Capturado, and
    ''' otherwise keep the existing Total. They always zero Exento and Gravado so the amount counts
    ''' as neither.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51B").Capturado = True Then
                MICOLECTION("51B").Total = MICOLECTION("51B").Cap1
            End If

            MICOLECTION("51B").Exento = 0.0
            MICOLECTION("51B").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51C").Capturado = True Then
                MICOLECTION("51C").Total = MICOLECTION("51C").Cap1
            End If

            MICOLECTION("51C").Exento = 0.0
            MICOLECTION("51C").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51D").Capturado = True Then
                MICOLECTION("51D").Total = MICOLECTION("51D").Cap1
            End If

            MICOLECTION("51D").Exento = 0.0
            MICOLECTION("51D").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51E").Capturado = True Then
                MICOLECTION("51E").Total = MICOLECTION("51E").Cap1
            End If

            MICOLECTION("51E").Exento = 0.0
            MICOLECTION("51E").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computes 10% of "01A" into "51G" with no capture override. For example, 01A of 10000
    ''' gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MILOCAL As CLS_TRABAJADORc
            MILOCAL = mTRABAJADOR
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MIPERIODO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSAGER As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mBase01A As Double = MICOLECTION("01A").Total
            Dim mImporte As Double = mBase01A * 0.1

            MICOLECTION("51G").Total = mImporte

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51H").Capturado = True Then   'Existe en la DB
                MICOLECTION("51H").Total = MICOLECTION("51H").Cap1
            End If

            MICOLECTION("51H").Exento = 0.0
            MICOLECTION("51H").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51I").Capturado = True Then   'Existe en la DB
                MICOLECTION("51I").Total = MICOLECTION("51I").Cap1
            End If

            MICOLECTION("51I").Exento = 0.0
            MICOLECTION("51I").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, "51J" is 16% of "01A" stored as a negative amount. For example, 01A of
    ''' 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51J").Capturado = True Then   'Existe en la DB
                MICOLECTION("51J").Total = MICOLECTION("51J").Cap1
            Else
                MICOLECTION("51J").Total = MICOLECTION("01A").Total * 0.16 * (-1)
            End If

            MICOLECTION("51J").Exento = 0.0
            MICOLECTION("51J").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Depends on "51J" being computed first. Two thirds of it with the sign flipped makes a
    ''' positive value when 51J is negative, so -1600 gives 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MICOLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If MICOLECTION("51F").Capturado = True Then   'Existe en la DB
                MICOLECTION("51F").Total = MICOLECTION("51F").Cap1
            Else
                MICOLECTION("51F").Total = (MICOLECTION("51J").Total / 3 * 2) * (-1)
            End If


            MICOLECTION("51F").Exento = 0.0
            MICOLECTION("51F").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
