' Payroll formulas that read and rewrite entries in a shared CLS_COLLECTION_CONCEPTOS, keyed by
' concept codes such as "PGR1", "IMP1", "51", "51A" and "51B". Most methods compute a total from
' other concepts, from tax tables (CLS_TABLAS_IMPUESTOS, CLS_IMPUESTOS) or from the worker's daily
' salary, and then let a manually captured amount replace it (Cap1, then Cap2, then Cap3; the
' first nonzero one wins). None of the functions assigns a return value, so results exist only in
' the collection's Total, Saldo, Exento and Gravado fields. Callers must therefore run them in an
' order where inputs such as "DNOM", "PGR1", "01A" or "51J" are already filled. Every method
' catches any exception and shows it in a message box instead of passing it on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS_REALES
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS_VARIABLES

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the period tax (IMP1), subsidy (SUBS, SUBN), credit (CRED) and the net result. The
    ''' period's taxable amount is projected to a monthly base, three tax tables are applied to it,
    ''' and each result is scaled back by the same day ratio. The net is then split into 51 when
    ''' positive or 51A when zero or negative. It is Overridable, so a derived formula class can
    ''' replace the whole chain.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim ISP As Double
        Dim nf11 As Double
        Dim nf12 As Double
        Dim nf13 As Double
        Dim nf14 As Double
        Dim nf15 As Double
        Dim g As Double
        Dim dP_Dias_Nominales As Double,
        mBase As Double
        Try
            Dim C_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim C_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_Periodo As CLS_PERIODO = mPERIODO

            dP_Dias_Nominales = gPARAMS02.DiasProyecta
            ' Every monthly-to-period conversion below multiplies or divides by this value.
            dP_Dias_Nominales = 30.4166
            'calculamos el percepcion ordinaria periodo bruto
            g = C_Conceptos("DNOM").Total + C_Conceptos("DPEND").Total
            'calculamos la cantidad gravable
            mBase = (C_Conceptos("PGR1").Total / g) * dP_Dias_Nominales

            ' mBase projects PGR1 to a month: PGR1 = 1500 over g = 15 days gives 1500/15×30.4166 =
            ' 3041.66. A nonzero captured PGR1 overwrites PGR1's own Total, not just the base, and
            ' the base is recomputed from it. If g is 0, Double division yields an infinite or NaN
            ' base instead of throwing.
            If C_Conceptos("PGR1").Cap1 <> 0 Then
                C_Conceptos("PGR1").Total = C_Conceptos("PGR1").Cap1
                mBase = (C_Conceptos("PGR1").Total / g) * dP_Dias_Nominales
            ElseIf C_Conceptos("PGR1").Cap2 <> 0 Then
                C_Conceptos("PGR1").Total = C_Conceptos("PGR1").Cap2
                mBase = (C_Conceptos("PGR1").Total / g) * dP_Dias_Nominales
            ElseIf C_Conceptos("PGR1").Cap3 <> 0 Then
                C_Conceptos("PGR1").Total = C_Conceptos("PGR1").Cap3
                mBase = (C_Conceptos("PGR1").Total / g) * dP_Dias_Nominales
            End If

            ' All three lookups key on the same monthly base. Table 113 gives the band for IMP1,
            ' and its rate is reused in the subsidy formula. Table 114 drives the subsidy and
            ' table 115 the credit.
            Dim tImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)

            'CALCULO DEL ISR
            Dim tImpuestos14 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
            Dim tImpuestos15 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)


            nf11 = tImpuestos.LimiteInferior 'limite inf
            nf12 = tImpuestos.CuotaFija  ' cuota fija 
            ' Excedente is held as a percentage, hence the division by 100. nf13 must keep this
            ' 113 rate until the subsidy step, which reads it again.
            nf13 = tImpuestos.Excedente / 100

            ' Monthly tax is (base − lower limit) × rate + fixed fee. For example, base 3041.66,
            ' limit 2000, rate 10% and fee 50 give 1041.66×0.10 + 50 = 154.17.
            nf15 = ((mBase - nf11) * nf13) + nf12

            'asignando impuesto
            C_Conceptos("IMP1").Total = (nf15 / dP_Dias_Nominales) * g
            ' IMP1 was just set to the period share of the monthly tax (154.17/30.4166×15 ≈
            ' 76.03). Here a captured amount replaces it only when IMP1 is flagged Capturado,
            ' unlike PGR1, CRED and 51A, whose Cap values apply without that check.
            If C_Conceptos("IMP1").Capturado Then
                If C_Conceptos("IMP1").Cap1 <> 0 Then
                    C_Conceptos("IMP1").Total = C_Conceptos("IMP1").Cap1
                ElseIf C_Conceptos("IMP1").Cap2 <> 0 Then
                    C_Conceptos("IMP1").Total = C_Conceptos("IMP1").Cap2
                ElseIf C_Conceptos("IMP1").Cap3 <> 0 Then
                    C_Conceptos("IMP1").Total = C_Conceptos("IMP1").Cap3
                End If
            End If

            nf11 = tImpuestos14.LimiteInferior  'limite inf
            nf12 = tImpuestos14.CuotaFija  ' cuota fija 
            nf14 = tImpuestos14.Excedente / 100

            ' From here nf11 and nf12 hold table 114's limit and fee, while nf13 is still the
            ' table 113 rate. The excess is multiplied by both rates, the 114 fee is added, and
            ' the result is scaled by FactorSubcidio.
            nf15 = (((((mBase - nf11) * nf13) * nf14) + nf12) * gPARAMS02.FactorSubcidio)
            ' SUBS is the period share of the factored monthly subsidy, using the same day ratio
            ' as IMP1.
            C_Conceptos("SUBS").Total = (nf15 / dP_Dias_Nominales) * g
            ' SUBN repeats the unfactored expression and subtracts the factored one, so it holds
            ' the part removed by FactorSubcidio, converted to the period. A factor of 1 makes it
            ' 0.
            C_Conceptos("SUBN").Total = ((((((mBase - nf11) * nf13) * nf14) + nf12) - nf15) / dP_Dias_Nominales) * g


            nf12 = tImpuestos15.CuotaFija  ' cuota fija
            ' CRED takes only table 115's fixed fee for the monthly base, scaled to the period.
            ' Any nonzero captured value then replaces it, with no Capturado check.
            C_Conceptos("CRED").Total = (nf12 / dP_Dias_Nominales) * g
            If C_Conceptos("CRED").Cap1 <> 0 Then
                C_Conceptos("CRED").Total = C_Conceptos("CRED").Cap1
            ElseIf C_Conceptos("CRED").Cap2 <> 0 Then
                C_Conceptos("CRED").Total = C_Conceptos("CRED").Cap2
            ElseIf C_Conceptos("CRED").Cap3 <> 0 Then
                C_Conceptos("CRED").Total = C_Conceptos("CRED").Cap3
            End If


            ' Net = IMP1 − (SUBS + CRED). With IMP1 76.03, SUBS 50 and CRED 40 the net is −13.97:
            ' 51 becomes 0 and 51A keeps −13.97. Exactly zero also goes to the 51A branch.
            ISP = C_Conceptos("IMP1").Total - (C_Conceptos("SUBS").Total + C_Conceptos("CRED").Total)
            If (ISP > 0) Then
                C_Conceptos("51").Total = ISP
                C_Conceptos("51A").Total = 0
            Else
                C_Conceptos("51").Total = 0
                C_Conceptos("51A").Total = ISP
            End If


            ' The capture overrides run after the split, so a captured 51 can end up alongside a
            ' nonzero 51A.
            If C_Conceptos("51").Capturado Then
                If C_Conceptos("51").Cap1 <> 0 Then
                    C_Conceptos("51").Total = C_Conceptos("51").Cap1
                ElseIf C_Conceptos("51").Cap2 <> 0 Then
                    C_Conceptos("51").Total = C_Conceptos("51").Cap2
                ElseIf C_Conceptos("51").Cap3 <> 0 Then
                    C_Conceptos("51").Total = C_Conceptos("51").Cap3
                End If
            End If

            If C_Conceptos("51A").Cap1 <> 0 Then
                C_Conceptos("51A").Total = C_Conceptos("51A").Cap1
            ElseIf C_Conceptos("51A").Cap2 <> 0 Then
                C_Conceptos("51A").Total = C_Conceptos("51A").Cap2
            ElseIf C_Conceptos("51A").Cap3 <> 0 Then
                C_Conceptos("51A").Total = C_Conceptos("51A").Cap3
            End If
        Catch ex As Exception
            ' The message names the worker's key so the failing employee can be identified. Totals
            ' already written before the error stay in the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B under regulation 86 from concepts 30, 21 and 29. Each extra payment is spread to
    ''' a 30-day share and added to a 30-day salary base. The extra tax this causes is turned into
    ''' an effective rate, which is then applied to the whole taxable payment. In special periods it
    ''' also clears the regular tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Dim Base As Double,
        mISR_30IMPORTE As Double,
        BASEISR As Double

        Dim ISR_SIN_INDEMISR As Double,
        ISR_SIN_AGUINGALDOISR As Double,
        FACTOR_INDEM_ISR As Double,
        FACTOR_AGUINALDO_ISR As Double,
        INDEM_ISR As Double,
        AGUINGALDO_ISR As Double,
        MENSUAL_ANUAL As Double,
        MENSUAL_ANUAL_AGUIN As Double,
        AGUINGALDO_ISR_R86 As Double
        ' Separate calculators keep the plain-salary tax in mISPT1 untouched while mISPT2 and
        ' mISPT3 are recalculated for the raised bases.
        Dim mISPT1 As New CLS_IMPUESTOS,
        mISPT2 As New CLS_IMPUESTOS,
        mISPT3 As New CLS_IMPUESTOS
        Dim iNUM_DIAS As Int32
        Try
            Dim C_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            AGUINGALDO_ISR_R86 = 0
            INDEM_ISR = 0
            AGUINGALDO_ISR = 0
            iNUM_DIAS = 30

            ' The base is always a 30-day salary, whatever the period length: a daily salary of
            ' 200 gives 6000. mISPT1.ISPT is the tax on it, and every rate below is measured
            ' against it.
            Base = mTRABAJADOR.SueldoDiario * iNUM_DIAS
            mISPT1.CalculoReglamento113_(Base)

            ' For concept 30, a captured 51B wins first. Next comes a captured 51D whose Cap3 is
            ' 1. If 51D is captured with any other Cap3, INDEM_ISR stays 0. Only otherwise does
            ' the rate method run.
            If C_Conceptos("30").Reglamento = 86 Then
                'INDEMISR()
                If (C_Conceptos("51B").Capturado()) Then
                    INDEM_ISR = C_Conceptos("51B").Cap1
                ElseIf (C_Conceptos("51D").Capturado()) Then
                    If C_Conceptos("51D").Cap3 = 1 Then
                        INDEM_ISR = C_Conceptos("51D").Cap1
                    End If
                Else
                    ' Only the taxable part (Total minus exempt EX30) counts. Worked example:
                    ' 36500 taxable adds 36500/365×30 = 3000 to the base. If tax on 9000 exceeds
                    ' tax on 6000 by 600, the rate is 600/3000 = 0.2, so INDEM_ISR = 36500×0.2 =
                    ' 7300.
                    ISR_SIN_INDEMISR = C_Conceptos("30").Total - C_Conceptos("EX30").Total
                    FACTOR_INDEM_ISR = (ISR_SIN_INDEMISR / 365) * iNUM_DIAS
                    MENSUAL_ANUAL = (Base + FACTOR_INDEM_ISR)
                    mISPT2.CalculoReglamento113_(MENSUAL_ANUAL)
                    BASEISR = mISPT2.ISPT - mISPT1.ISPT
                    ' A zero spread share means there is no taxable amount; this guard avoids
                    ' dividing by zero and yields no tax.
                    If FACTOR_INDEM_ISR <> 0 Then
                        mISR_30IMPORTE = BASEISR / FACTOR_INDEM_ISR
                        INDEM_ISR = ISR_SIN_INDEMISR * mISR_30IMPORTE
                    Else
                        INDEM_ISR = 0
                    End If

                End If
            Else
                INDEM_ISR = 0
            End If


            'aguingaldoisr
            If C_Conceptos("21").Reglamento = 86 Then
                ' Concept 21 goes through the same rate method, using its taxable part net of
                ' EX21, with mISPT3 recalculated on the raised base.
                ISR_SIN_AGUINGALDOISR = C_Conceptos("21").Total - C_Conceptos("EX21").Total
                FACTOR_AGUINALDO_ISR = (ISR_SIN_AGUINGALDOISR / 365) * iNUM_DIAS

                MENSUAL_ANUAL_AGUIN = (Base + FACTOR_AGUINALDO_ISR)
                mISPT3.CalculoReglamento113_(MENSUAL_ANUAL_AGUIN)

                BASEISR = mISPT3.ISPT - mISPT1.ISPT
                If FACTOR_AGUINALDO_ISR <> 0 Then
                    mISR_30IMPORTE = BASEISR / FACTOR_AGUINALDO_ISR
                    AGUINGALDO_ISR = ISR_SIN_AGUINGALDOISR * mISR_30IMPORTE
                Else
                    AGUINGALDO_ISR = 0
                End If
            Else
                AGUINGALDO_ISR = 0
            End If


            ' Concept 29 uses its full Total with no exempt deduction and recalculates mISPT3
            ' again. Its result is kept apart in AGUINGALDO_ISR_R86 so that the amounts for
            ' concepts 21 and 29 both reach 51B.
            If C_Conceptos("29").Reglamento = 86 Then
                ISR_SIN_AGUINGALDOISR = C_Conceptos("29").Total
                FACTOR_AGUINALDO_ISR = (ISR_SIN_AGUINGALDOISR / 365) * iNUM_DIAS

                MENSUAL_ANUAL_AGUIN = (Base + FACTOR_AGUINALDO_ISR)
                mISPT3.CalculoReglamento113_(MENSUAL_ANUAL_AGUIN)

                BASEISR = mISPT3.ISPT - mISPT1.ISPT
                If FACTOR_AGUINALDO_ISR <> 0 Then
                    mISR_30IMPORTE = BASEISR / FACTOR_AGUINALDO_ISR
                    AGUINGALDO_ISR_R86 = ISR_SIN_AGUINGALDOISR * mISR_30IMPORTE
                Else
                    AGUINGALDO_ISR_R86 = 0
                End If
            Else
                AGUINGALDO_ISR_R86 = 0
            End If


            ' A captured 51B keeps Cap1 as entered and discards the computed parts. Otherwise the
            ' three amounts are summed, and a negative sum is clamped to 0.
            If (C_Conceptos("51B").Capturado()) Then
                C_Conceptos("51B").Total = C_Conceptos("51B").Cap1
            Else
                C_Conceptos("51B").Total = INDEM_ISR + AGUINGALDO_ISR + AGUINGALDO_ISR_R86
                If C_Conceptos("51B").Total < 0 Then
                    C_Conceptos("51B").Total = 0
                End If

            End If


            ' A period marked IsEspecial but not IsEspecial2 zeroes 51, 51A, IMP1 and CRED. This
            ' overwrites whatever d_51_ISPT_SA_ stored if that method ran first. Both flags are
            ' evaluated because And does not short-circuit.
            If (mPERIODO.IsEspecial) And (Not mPERIODO.IsEspecial2) Then
                C_Conceptos("51A").Total = 0
                C_Conceptos("51").Total = 0
                C_Conceptos("IMP1").Total = 0
                C_Conceptos("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C under regulation 79 as an effective monthly tax rate applied to PGR3, unless a
    ''' captured amount exists.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object


        Dim Base As Double
        Dim ISP_PGRA3 As Double = 0.0#
        Dim dias_del_mes As Integer
        Dim PRIMEROt, PRESUPe As Double
        Dim X79 As CLS_CONCEPTO
        Dim mISPT1 As New CLS_IMPUESTOS
        Try
            X79 = mCONCEPTOS("51C")
            ' When captured, the first nonzero Cap wins. A capture whose three values are all zero
            ' forces Total to 0 instead of keeping the earlier value.
            If X79.Capturado Then
                If X79.Cap1 <> 0 Then
                    X79.Total = X79.Cap1

                ElseIf X79.Cap2 <> 0 Then
                    X79.Total = X79.Cap2

                ElseIf X79.Cap3 <> 0 Then
                    X79.Total = X79.Cap3
                Else
                    X79.Total = 0
                End If

            Else
                ' The base uses the real day count of the month containing the period's start
                ' date: 200 daily in a 31-day month gives 6200. If its tax is 620, the rate is
                ' 0.10, and PGR3 = 5000 gives 500. A zero daily salary makes the rate NaN or
                ' infinite rather than throwing.
                dias_del_mes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                Base = mTRABAJADOR.SueldoDiario * dias_del_mes
                mISPT1.CalculoReglamento113_(Base)
                ISP_PGRA3 = mISPT1.ISPT / Base
                PRIMEROt = mCONCEPTOS("PGR3").Total
                PRESUPe = PRIMEROt * ISP_PGRA3
                X79.Total = PRESUPe
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured 51D. Cap3 = 0 copies Cap1 into Total, and any other Cap3 sets Total
    ''' to 0.01. The same Cap3 flag decides, in the regulation-86 method, whether 51D's Cap1 becomes
    ''' INDEM_ISR. An uncaptured 51D keeps its existing Total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim X51D As CLS_CONCEPTO = mCONCEPTOS("51D")
            If X51D.Capturado Then

                If X51D.Cap3 = 0 Then
                    X51D.Total = X51D.Cap1
                Else
                    X51D.Total = 0.01
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 51B's Total without checking Capturado.
    ''' When all three are zero, the Total from earlier steps is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim C_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If mCONCEPTOS("51B").Cap1 <> 0 Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
            ElseIf mCONCEPTOS("51B").Cap2 <> 0 Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2
            ElseIf mCONCEPTOS("51B").Cap3 <> 0 Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51C either takes Cap1 when captured (0 if Cap1 is zero) or collects one installment per
    ''' matching balance record.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim C_concepto As CLS_CONCEPTO
        Dim C_saldo As CLS_SALDOS
        Dim Base As Double
        Dim mcalculo As Boolean
        Try
            mcalculo = mCONCEPTOS("51C").Capturado


            If (mcalculo = True) Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    ' Each saldo row for 51C adds Descuento while the balance exceeds it,
                    ' otherwise the whole remaining Saldo. Saldo 300 with Descuento 100 adds 100
                    ' and leaves 200; Saldo 80 with Descuento 100 adds 80 and leaves 0. Total is
                    ' added to, not replaced, so several rows sum onto any Total already present.
                    ' Saldo keeps only the last row's remainder.
                    For Each C_saldo In mSALDOS
                        If C_saldo.ClaveConcepto = "51C" Then
                            Base = C_saldo.Saldo - C_saldo.Descuento
                            C_concepto = mCONCEPTOS("51C")
                            C_concepto.Total += IIf(Base > 0, C_saldo.Descuento, C_saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Base > 0, Base, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51E takes the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check. If all are
    ''' zero, the Total already stored is left as it is.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B copies Cap1. Exento and Gravado are cleared on every call, captured or not.
    ''' This method and the regulation-86 and adjustment methods all write 51B's Total, so whichever
    ''' runs last decides it.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C copies Cap1, and Exento and Gravado are cleared either way. Because the
    ''' regulation-79 and credit-adjustment methods also set 51C, the order of calls decides the
    ''' final Total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D copies Cap1 regardless of Cap3, unlike d_51D_AjusteAnualIspt, which writes
    ''' 0.01 when Cap3 is nonzero. Exento and Gravado are cleared either way.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51E copies Cap1 only, ignoring Cap2 and Cap3, which
    ''' d_51E_ComplementoSubsidioEmpleo does consult. Exento and Gravado are cleared either way.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is 10 percent of 01A's Total: 10000 gives 1000. No capture can override it, and Exento
    ''' and Gravado are left untouched.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim ISR_PAGOS_PROVISIONALES As Double

        Try
            Dim C_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim C_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_Periodo As CLS_PERIODO = mPERIODO
            Dim C_mANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim BASE As Double
            BASE = C_Conceptos.Item("01A").Total

            ISR_PAGOS_PROVISIONALES = (BASE * 0.1)
            C_Conceptos.Item("51G").Total = ISR_PAGOS_PROVISIONALES

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51H copies Cap1; otherwise Total keeps its prior value. Exento and Gravado are
    ''' cleared on every call.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51I copies Cap1; otherwise Total keeps its prior value. Exento and Gravado are
    ''' cleared on every call.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A's Total with the sign flipped: 10000 gives
    ''' −1600. A captured Cap1 is stored as entered, sign included.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51F is two thirds of 51J's stored Total with the sign flipped. It
    ''' therefore reads 51J and needs d_51J_IVA_CAUSADO_HONORARIOS_ to have run first. With 51J =
    ''' −1600 it gives 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1

                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


End Class
