' Computes a family of tax-related payroll concepts for one worker and period by reading and
' writing entries, keyed by concept code, in the shared CLS_COLLECTION_CONCEPTOS. Most methods
' compute a Total from other totals or from tax tables and then let a captured amount replace it,
' taking Cap1, then Cap2, then Cap3, whichever is first nonzero. Several methods read totals that
' others write: 51F reads 51J, and d_51x_REGLAMENTO_86_ may zero what d_51_ISPT_SA_ stores. The
' order of calls over the same collection therefore decides the final values. Each method catches
' its own exceptions and shows a message box, keeping any totals already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftLogic

Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

 
    '-------51
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTR As CLS_TRABAJADORc
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            mTR = mTRABAJADOR
            mCOL = mCONCEPTOS
            mPER = mPERIODO
            Dim mDIASPROYECTA As Double = gPARAMS02.DiasProyecta


            ' The fixed 30.4166 replaces the value just read from gPARAMS02, so every projection
            ' and scale-back below uses 30.4166.
            mDIASPROYECTA = 30.4166

            Dim mBruto, mPerceptivo As Double
            Dim mLimiteInferior1, mLimiteInferior2 As Double
            Dim mCuotaFija1, mCuotaFija2 As Double
            Dim mExc1, mExc2 As Double
            Dim mISPT1, mISPT2 As Double
            Dim mCredito As Double


            ' Sum of the DNOM and DPEND totals. It is the divisor for the monthly projection and
            ' the multiplier that turns each monthly amount back into a period amount. When it is
            ' 0, every result below becomes 0.
            mBruto = mCOL("DNOM").Total + mCOL("DPEND").Total

            ' A nonzero captured amount replaces the PGR1 total before the projection. No
            ' Capturado check is made here, so any nonzero Cap value counts.
            If mCOL("PGR1").Cap1 <> 0 Then
                mCOL("PGR1").Total = mCOL("PGR1").Cap1
            ElseIf mCOL("PGR1").Cap2 <> 0 Then
                mCOL("PGR1").Total = mCOL("PGR1").Cap2
            ElseIf mCOL("PGR1").Cap3 <> 0 Then
                mCOL("PGR1").Total = mCOL("PGR1").Cap3
            End If

            ' Projects the period's taxable amount to a monthly equivalent. For example, 5000
            ' earned over 15 days gives 5000 / 15 * 30.4166 = 10138.87. With zero days the
            ' projection is 0, so the computed amounts are 0.
            mPerceptivo = If(mBruto > 0, mCOL("PGR1").Total / mBruto * mDIASPROYECTA, 0)


            ' All three table lookups use the same projected amount. Table 113 gives the tax, 114
            ' the subsidy, and 115 the credit.
            Dim objTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPerceptivo)
            Dim objTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPerceptivo)
            Dim objTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPerceptivo)


            mLimiteInferior1 = objTablaImpuestos.LimiteInferior
            mCuotaFija1 = objTablaImpuestos.CuotaFija
            mExc1 = objTablaImpuestos.Excedente / 100
            ' Monthly tax is the excess over the lower limit times the rate, plus the fixed fee.
            ' For example, a projection of 10000 with limit 9000, rate 20 and fee 500 gives 1000 *
            ' 0.2 + 500 = 700. With mBruto 15, IMP1 becomes 700 / 30.4166 * 15 ≈ 345.21.
            mISPT1 = (mPerceptivo - mLimiteInferior1) * mExc1 + mCuotaFija1
            mCOL("IMP1").Total = mISPT1 / mDIASPROYECTA * mBruto

            ' IMP1 is overridden only when it is flagged as captured and one of its Cap values is
            ' nonzero. Otherwise the computed tax stays.
            If mCOL("IMP1").Capturado Then
                If mCOL("IMP1").Cap1 <> 0 Then
                    mCOL("IMP1").Total = mCOL("IMP1").Cap1
                ElseIf mCOL("IMP1").Cap2 <> 0 Then
                    mCOL("IMP1").Total = mCOL("IMP1").Cap2
                ElseIf mCOL("IMP1").Cap3 <> 0 Then
                    mCOL("IMP1").Total = mCOL("IMP1").Cap3
                End If
            End If

            mLimiteInferior2 = objTablaImpuestos114.LimiteInferior
            mCuotaFija2 = objTablaImpuestos114.CuotaFija
            mExc2 = objTablaImpuestos114.Excedente / 100
            ' The 114 amount is built with both rates, mExc1 and mExc2, and is then scaled by
            ' FactorSubcidio. Only this scaled part is stored as SUBS.
            mISPT2 = ((mPerceptivo - mLimiteInferior2) * mExc1 * mExc2 + mCuotaFija2) * gPARAMS02.FactorSubcidio
            mCOL("SUBS").Total = mISPT2 / mDIASPROYECTA * mBruto

            ' SUBN receives the remainder of the same unscaled amount. With a factor of 0.8, SUBS
            ' gets 80% and SUBN gets 20%, both brought back to the period the same way as IMP1.
            mCOL("SUBN").Total = ((mPerceptivo - mLimiteInferior2) * mExc1 * mExc2 + mCuotaFija2 - mISPT2) / mDIASPROYECTA * mBruto

            mCredito = objTablaImpuestos115.CuotaFija
            mCOL("CRED").Total = mCredito / mDIASPROYECTA * mBruto

            ' As with PGR1, CRED is overridden by any nonzero Cap value without checking
            ' Capturado.
            If mCOL("CRED").Cap1 <> 0 Then
                mCOL("CRED").Total = mCOL("CRED").Cap1
            ElseIf mCOL("CRED").Cap2 <> 0 Then
                mCOL("CRED").Total = mCOL("CRED").Cap2
            ElseIf mCOL("CRED").Cap3 <> 0 Then
                mCOL("CRED").Total = mCOL("CRED").Cap3
            End If

            Dim mDiferencia As Double
            ' The final totals of IMP1, SUBS and CRED are used here, including any overrides. A
            ' positive difference goes to 51. A zero or negative difference goes to 51A with its
            ' negative sign kept, for example 300 - (200 + 150) = -50.
            mDiferencia = mCOL("IMP1").Total - (mCOL("SUBS").Total + mCOL("CRED").Total)
            If mDiferencia > 0 Then
                mCOL("51").Total = mDiferencia
                mCOL("51A").Total = 0
            Else
                mCOL("51").Total = 0
                mCOL("51A").Total = mDiferencia
            End If

            ' Only 51 needs the Capturado flag before a Cap value can replace it. 51A below is
            ' replaced by any nonzero Cap value.
            If mCOL("51").Capturado Then
                If mCOL("51").Cap1 <> 0 Then
                    mCOL("51").Total = mCOL("51").Cap1
                ElseIf mCOL("51").Cap2 <> 0 Then
                    mCOL("51").Total = mCOL("51").Cap2
                ElseIf mCOL("51").Cap3 <> 0 Then
                    mCOL("51").Total = mCOL("51").Cap3
                End If
            End If

            If mCOL("51A").Cap1 <> 0 Then
                mCOL("51A").Total = mCOL("51A").Cap1
            ElseIf mCOL("51A").Cap2 <> 0 Then
                mCOL("51A").Total = mCOL("51A").Cap2
            ElseIf mCOL("51A").Cap3 <> 0 Then
                mCOL("51A").Total = mCOL("51A").Cap3
            End If

        Catch ex As Exception
            ' The worker's Clave is added to the message so the failing employee can be
            ' identified. Totals set before the failure remain in the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--------51X
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' There are three separate calculators: mCALCULO holds the base monthly-salary tax, and
        ' the other two hold the tax with an extra amount added, so the base ISPT can be
        ' subtracted from each.
        Dim mCALCULO As New CLS_IMPUESTOS
        Dim mCALCULO2 As New CLS_IMPUESTOS
        Dim mCALCULO3 As New CLS_IMPUESTOS
        Try
            Dim mSUELDOS, mSUELDO_ANUAL, mISPT2, mISPT3, mP30, mP21, mP29 As Double

            Dim mEX30 As Double
            Dim M, MABA As Double
            Dim lngDIAS As Integer
            Dim MCON As CLS_COLLECTION_CONCEPTOS

            MCON = mCONCEPTOS


            mP29 = 0
            mP30 = 0
            mP21 = 0
            ' Every figure in this method is put on a 30-day month, whatever the period's real
            ' length.
            lngDIAS = 30

            mSUELDOS = mTRABAJADOR.SueldoDiario * lngDIAS
            ' Tax on 30 days of daily salary. This is the baseline that each marginal-rate
            ' calculation below subtracts.
            mCALCULO.CalculoReglamento113SinSubsEmp_(mSUELDOS)

            If mCONCEPTOS("30").Reglamento = 86 Then

                ' When 51B is captured, its Cap1 is used directly for the 30 portion. The 51B
                ' block further down also sets 51B's total straight from Cap1, so this value does
                ' not enter the sum.
                If mCONCEPTOS("51B").Capturado Then
                    mP30 = mCONCEPTOS("51B").Cap1
                Else
                    ' Only the part of concept 30 not covered by EX30 is taxed. One 30-day share
                    ' of it (amount / 365 * 30) is added to the monthly salary, the extra tax
                    ' divided by that share gives a rate, and the rate is applied to the whole
                    ' amount. For example, salary 9000 and amount 7300 give a share of 600. If
                    ' tax(9600) - tax(9000) = 120, the rate is 0.2 and mP30 = 1460.
                    mEX30 = mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                    mSUELDO_ANUAL = mEX30 / 365 * lngDIAS
                    M = mSUELDOS + mSUELDO_ANUAL
                    mCALCULO2.CalculoReglamento113SinSubsEmp_(M)
                    mISPT2 = mCALCULO2.ISPT - mCALCULO.ISPT
                    ' A zero share would make the rate a division by zero, so the portion is set
                    ' to 0 instead.
                    If mSUELDO_ANUAL <> 0 Then
                        MABA = mISPT2 / mSUELDO_ANUAL
                        mP30 = mEX30 * MABA
                    Else
                        mP30 = 0
                    End If
                    ' P30
                    If (mCONCEPTOS("890Z").Capturado Or mCONCEPTOS("590Z").Capturado) And (mCONCEPTOS("890Z").Cap1 <> 0 Or mCONCEPTOS("590Z").Cap1 <> 0) Then
                        mP30 = 0
                    End If
                End If
            Else
                mP30 = 0
            End If


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim mEX21 As Double
            ' This uses the same marginal-rate method as concept 30, applied to concept 21 less
            ' EX21.
            If mCONCEPTOS("21").Reglamento = 86 Then
                mEX21 = mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total
                mSUELDO_ANUAL = mEX21 / 365 * lngDIAS
                M = mSUELDOS + mSUELDO_ANUAL
                mCALCULO3.CalculoReglamento113SinSubsEmp_(M)
                mISPT3 = mCALCULO3.ISPT - mCALCULO.ISPT
                If mSUELDO_ANUAL <> 0 Then
                    MABA = mISPT3 / mSUELDO_ANUAL
                    mP21 = mEX21 * MABA
                Else
                    mP21 = 0
                End If
            Else
                mP21 = 0
            End If

            Dim mP29x As Double
            ' Concept 29 uses its full total with no exempt part removed. mCALCULO3 is reused
            ' here; its ISPT is replaced by this call and read right away.
            If mCONCEPTOS("29").Reglamento = 86 Then
                mP29x = mCONCEPTOS("29").Total
                mSUELDO_ANUAL = mP29x / 365 * lngDIAS
                M = mSUELDOS + mSUELDO_ANUAL
                mCALCULO3.CalculoReglamento113SinSubsEmp_(M)
                mISPT3 = mCALCULO3.ISPT - mCALCULO.ISPT
                If mSUELDO_ANUAL <> 0 Then
                    MABA = mISPT3 / mSUELDO_ANUAL
                    mP29 = mP29x * MABA
                Else
                    mP29 = 0
                End If
            Else
                mP29 = 0
            End If

            If mCONCEPTOS("51B").Capturado Then
                'PROVIENE DEL 51J, VIENE AJUSTE MENSUAL ISPT
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
            Else
                ' The three portions are added, and a negative sum is clamped to 0.
                mCONCEPTOS("51B").Total = mP30 + mP21 + mP29
                If mCONCEPTOS("51B").Total < 0 Then
                    mCONCEPTOS("51B").Total = 0
                End If
            End If

            ' For a period marked IsEspecial but not IsEspecial2, the 51, 51A, IMP1 and CRED
            ' totals are zeroed. These are the totals d_51_ISPT_SA_ writes, so they end up zero
            ' only if this runs after it.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                mCONCEPTOS("51A").Total = 0
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_IXNOMEX_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim porc As Double = 0
        Dim cISPT As New CLS_IMPUESTOS
        Try
            Dim m As CLS_CONCEPTO
            m = mCONCEPTOS("51C")


            ' A captured 51C takes the first nonzero Cap value, or 0 when all are zero. The
            ' calculation below is skipped in that case.
            If m.Capturado Then
                If m.Cap1 <> 0 Then
                    m.Total = m.Cap1
                ElseIf m.Cap2 <> 0 Then
                    m.Total = m.Cap2
                ElseIf m.Cap3 <> 0 Then
                    m.Total = m.Cap3
                Else
                    m.Total = 0
                End If

            Else
                ' The actual number of days in the month of FechaInicial is used, so a 31-day
                ' month with daily salary 300 gives a base of 9300.
                Dim days As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim bruto As Double = mTRABAJADOR.SueldoDiario * days

                cISPT.CalculoReglamento113SinSubsEmp_(bruto)

                ' Effective rate is tax divided by the monthly base. With a zero daily salary the
                ' base is 0, and the Double division yields NaN or Infinity rather than an
                ' exception.
                porc = cISPT.ISPT / bruto

                Dim PagoConta As Double
                PagoConta = mCONCEPTOS("PGR3").Total

                Dim Resultado As Double
                Resultado = PagoConta * porc
                ' A negative result is stored as a positive amount in 800 and 51C is set to 0. A
                ' result of zero or more goes to 51C.
                If Resultado < 0 Then
                    Resultado = Resultado * -1
                    mCONCEPTOS("800").Total = Resultado
                    m.Total = 0
                Else
                    m.Total = Resultado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '------51D
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim m As CLS_CONCEPTO
            m = mCONCEPTOS("51D")
            ' The sign of the captured Cap1 chooses the target: a negative value becomes a
            ' positive 890Z total and a positive value becomes the 590Z total. A zero Cap1 writes
            ' to neither, but 51D is still cleared.
            If m.Capturado Then
                If m.Cap1 <> 0 Then
                    If m.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = m.Cap1 * -1
                    ElseIf m.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = m.Cap1
                    End If
                End If
                '-----Se limpia para que no genere complemento despues que genero correctamente el ajuste -----
                mCONCEPTOS("51D").Cap1 = 0
                ' Clearing every field and Capturado means a second pass over the same collection
                ' finds 51D uncaptured and does nothing.
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False


            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    '51B

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This has no Capturado check, and when all Cap values are zero the existing 51B total
            ' is kept.
            If MCON("51B").Cap1 <> 0 Then
                MCON("51B").Total = MCON("51B").Cap1
            ElseIf MCON("51B").Cap2 <> 0 Then
                MCON("51B").Total = MCON("51B").Cap2
            ElseIf MCON("51B").Cap3 <> 0 Then
                MCON("51B").Total = MCON("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    '51C
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' A captured 51C with a zero Cap1 is forced to 0 and does not fall through to the
            ' balances.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim s As CLS_SALDOS
                    Dim t As Double
                    ' For each 51C balance row, the installment is deducted if it fits; otherwise
                    ' the remaining balance is taken. For example, balance 500 and discount 200
                    ' add 200 and leave 300, while balance 150 and discount 200 add 150 and leave
                    ' 0. The Total accumulates across rows onto its current value, but Saldo holds
                    ' only the last matching row's remainder.
                    For Each s In mSALDOS
                        If s.ClaveConcepto = "51C" Then
                            t = s.Saldo - s.Descuento
                            mCONCEPTOS("51C").Total += IIf(t > 0, s.Descuento, s.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(t > 0, t, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    '------51E
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This uses the first nonzero Cap value, with no Capturado check. With all Cap values
            ' at zero, the 51E total is left as it was.
            If mCC("51E").Cap1 <> 0 Then
                mCC("51E").Total = mCC("51E").Cap1
            ElseIf mCC("51E").Cap2 <> 0 Then
                mCC("51E").Total = mCC("51E").Cap2
            ElseIf mCC("51E").Cap3 <> 0 Then
                mCC("51E").Total = mCC("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    '--------51B
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured concept takes Cap1 even when it is zero. Exento and Gravado are cleared
            ' on every call, captured or not.
            If x("51B").Capturado Then
                x("51B").Total = x("51B").Cap1
            End If
            x("51B").Exento = 0
            x("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    '----------51C
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This has the same rule as the other captured-only concepts: Cap1 replaces the total
            ' only when captured, and the exempt and taxed parts are always reset.
            If x("51C").Capturado Then
                x("51C").Total = x("51C").Cap1
            End If
            x("51C").Exento = 0
            x("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    '------------51D
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The 51D total comes only from a captured Cap1. d_51D_AjusteAnualIspt clears 51D's
            ' Capturado flag, so after it runs this line leaves the total untouched.
            If x("51D").Capturado Then
                x("51D").Total = x("51D").Cap1
            End If
            x("51D").Exento = 0
            x("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    '--------------51E
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This follows the same captured-only rule, resetting Exento and Gravado every time.
            If x("51E").Capturado Then
                x("51E").Total = x("51E").Cap1
            End If
            x("51E").Exento = 0
            x("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    '---------------51G
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTR As CLS_TRABAJADORc
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mACUMULADO As CLS_COLLECTION_CONCEPTOS
            mTR = mTRABAJADOR
            mCOL = mCONCEPTOS
            mPER = mPERIODO
            mACUMULADO = mANUALES

            Dim k As Double
            Dim j As Double
            ' The 51G total is 10% of the 01A total, for example 10000 gives 1000. Captured values
            ' are not consulted.
            k = mCOL("01A").Total
            j = k * 0.1
            mCOL("51G").Total = j
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    '----------51H
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This follows the same captured-only rule as the other 51 concepts that have no
            ' calculation of their own.
            If x("51H").Capturado Then
                x("51H").Total = x("51H").Cap1
            End If
            x("51H").Exento = 0
            x("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This also follows the captured-only rule; 51I has no computed value when not
            ' captured.
            If x("51I").Capturado Then
                x("51I").Total = x("51I").Cap1
            End If
            x("51I").Exento = 0
            x("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If x("51J").Capturado Then
                x("51J").Total = x("51J").Cap1
            Else
                ' When not captured, the 51J total is 16% of 01A stored as a negative amount, so
                ' 10000 gives -1600.
                x("51J").Total = x("01A").Total * 0.16 * -1
            End If
            x("51J").Exento = 0
            x("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If x("51F").Capturado Then
                x("51F").Total = x("51F").Cap1
            Else
                ' The uncaptured value is derived from the 51J total, so 51J must already be
                ' computed. Two thirds of 51J with the sign flipped: a 51J of -1600 gives 1066.67.
                x("51F").Total = ((x("51J").Total / 3) * 2) * -1
            End If
            x("51F").Exento = 0
            x("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
