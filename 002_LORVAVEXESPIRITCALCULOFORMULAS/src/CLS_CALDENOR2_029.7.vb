' Computes payroll withholding concepts for one worker in one period. Each method reads and writes
' Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo on concepts looked up by string code
' in the CLS_COLLECTION_CONCEPTOS passed in. d_51_ISPT_SA_ projects a taxable amount, looks up
' three bracket tables and splits the net result between concepts 51 and 51A; the regulation-86
' and regulation-79 routines derive marginal tax factors from CLS_IMPUESTOS; most other methods
' copy captured values into totals. Methods share state through the collection, so
' d_51J_IVA_CAUSADO_HONORARIOS_ must run before d_51F_IVA_RETENIDO_, and d_51x_REGLAMENTO_86_
' clears totals written by d_51_ISPT_SA_ in special periods only if it runs after it. Every method
' catches all exceptions, shows them in a message box and returns Nothing, so callers see a
' failure only as partly written totals.
Imports Core = LORVAVEX.ESPIRIT.CALCULO.REGLAS.LOGIC
Imports Ent = LORVAVEX.ESPIRIT.ENTIDADES
Imports ESP = Espirit.Modulo
Imports REG = LORVAVEX.LOGIC.REGLAS
Imports Procesa = LORVAVEX.ESPIRIT.CALCULO.REGLAS.LOGIC
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ENTIDADES

Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO


    'Cálculo de ISPT solo CUN2
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONCs As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim tb As DataTable
        Dim mLimInf As Double
        Dim mCuotaFija As Double
        Dim mExcedente As Double
        Dim mIsptCalculado As Double
        Dim mLimiteInfSubs As Double
        Dim mCuotaFijaSubs As Double
        Dim mExcedenteSubs As Double
        Dim mSubsidio As Double
        Dim mSubsidioEntregado As Double
        Dim mCuotaFijaEmpl As Double
        Dim mIspt As Double
        Dim mTotalNominas As Double
        Dim mDias As Double


        ' Any exception is shown with the worker's Clave and then swallowed, so concepts keep
        ' whatever totals were already written when the failure happened.
        Try
            mTRAB = mTRABAJADOR
            mCONCs = mCONCEPTOS
            mPER = mPERIODO

            'cambio solicitado 2/04/2022

            mDias = gPARAMS02.DiasProyecta

            '21.04.2022 cambio solicitado
            mDias = 30.4166

            'cambio solicitado 24-08-2023
            mTotalNominas = mCONCs("DNOM").Total + mCONCs("DPEND").Total

            'TABLA ISPT
            mIsptCalculado = (mCONCs("PGR1").Total / mTotalNominas) * mDias 'sueldo diario


            ' A captured PGR1 value wins over the computed one: Cap1 is checked first, then Cap2,
            ' then Cap3, and the first nonzero one replaces PGR1.Total in the collection itself,
            ' so later readers of PGR1 also see it. For example, Cap1 = 0 and Cap2 = 4000 make
            ' PGR1.Total 4000, and the projection is recomputed from 4000.
            If mCONCs("PGR1").Cap1 <> 0 Then
                mCONCs("PGR1").Total = mCONCs("PGR1").Cap1
                mIsptCalculado = (mCONCs("PGR1").Total / mTotalNominas) * mDias 'sueldo diario
            ElseIf mCONCs("PGR1").Cap2 <> 0 Then
                mCONCs("PGR1").Total = mCONCs("PGR1").Cap2
                mIsptCalculado = (mCONCs("PGR1").Total / mTotalNominas) * mDias 'sueldo diario
            ElseIf mCONCs("PGR1").Cap3 <> 0 Then
                mCONCs("PGR1").Total = mCONCs("PGR1").Cap3
                mIsptCalculado = (mCONCs("PGR1").Total / mTotalNominas) * mDias 'sueldo diario
            End If


            ' On Doubles the division above gives a non-finite value instead of raising when DNOM
            ' + DPEND is 0, and this reset replaces it with 0 before the table lookups.
            If mTotalNominas = 0 Then
                mIsptCalculado = 0
            End If

            'ISPT TABLA 113
            Dim oIsptQuincena As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIsptCalculado)
            'Cálculo del subsidio SOLO CUN2
            Dim oSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIsptCalculado)
            'Cálculo de crédito pago a favor SOLO CUN2
            Dim oSaldoFavor As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIsptCalculado)

            ' Bracket formula: tax = (amount - LimiteInferior) * rate + CuotaFija, with Excedente
            ' held as a percentage. For example, amount 12166.64, LimiteInferior 10000, Excedente
            ' 20 and CuotaFija 500 give 2166.64 * 0.2 + 500 = 933.33.
            mLimInf = oIsptQuincena.LimiteInferior
            mCuotaFija = oIsptQuincena.CuotaFija
            mExcedente = oIsptQuincena.Excedente / 100
            mIspt = ((mIsptCalculado - mLimInf) * mExcedente) + mCuotaFija

            ' Scales the projected tax back by the same ratio used to build mIsptCalculado.
            ' For example, PGR1 = 6000 over DNOM + DPEND = 15 gives 6000 / 15 * 30.4166 =
            ' 12166.64 for the tables, and the table tax is then multiplied by 15 / 30.4166.
            ' When DNOM + DPEND total zero, the projected amount is taken as 0, so the scaled
            ' results are 0.
            mCONCs("IMP1").Total = (mIspt / mDias) * mTotalNominas
            ' Unlike PGR1, CRED and 51A, IMP1 takes a captured Cap1, Cap2 or Cap3 only when
            ' Capturado is set.
            If mCONCs("IMP1").Capturado Then
                If mCONCs("IMP1").Cap1 <> 0 Then
                    mCONCs("IMP1").Total = mCONCs("IMP1").Cap1
                ElseIf mCONCs("IMP1").Cap2 <> 0 Then
                    mCONCs("IMP1").Total = mCONCs("IMP1").Cap2
                ElseIf mCONCs("IMP1").Cap3 <> 0 Then
                    mCONCs("IMP1").Total = mCONCs("IMP1").Cap3
                End If
            End If


            mLimiteInfSubs = oSubsidio.LimiteInferior
            mCuotaFijaSubs = oSubsidio.CuotaFija
            mExcedenteSubs = oSubsidio.Excedente / 100

            ' The gross subsidy multiplies the excess over the subsidy row's lower limit by both
            ' the ISPT row's rate (mExcedente) and the subsidy row's rate, adds the subsidy fixed
            ' fee, and then applies gPARAMS02.FactorSubcidio. This value is scaled into SUBS.
            mSubsidio = (((mIsptCalculado - mLimiteInfSubs) * mExcedente * mExcedenteSubs) + mCuotaFijaSubs) * gPARAMS02.FactorSubcidio

            mCONCs("SUBS").Total = (mSubsidio / mDias) * mTotalNominas

            ' SUBN gets the same gross amount minus the factored part, so the unscaled SUBS and
            ' SUBN add up to the unfactored gross. For example, a gross of 200 with a factor of
            ' 0.75 gives 150 and 50.
            mSubsidioEntregado = (((mIsptCalculado - mLimiteInfSubs) * mExcedente * mExcedenteSubs) + mCuotaFijaSubs) - mSubsidio
            mCONCs("SUBN").Total = (mSubsidioEntregado / mDias) * mTotalNominas


            ' The credit takes only the fixed fee of the row from GetTablaImpuestos115; no rate is
            ' applied to the excess.
            mCuotaFijaEmpl = oSaldoFavor.CuotaFija

            mCONCs("CRED").Total = (mCuotaFijaEmpl / mDias) * mTotalNominas
            ' The CRED override follows the Cap1, Cap2, Cap3 precedence whether or not Capturado
            ' is set.
            If mCONCs("CRED").Cap1 <> 0 Then
                mCONCs("CRED").Total = mCONCs("CRED").Cap1
            ElseIf mCONCs("CRED").Cap2 <> 0 Then
                mCONCs("CRED").Total = mCONCs("CRED").Cap2
            ElseIf mCONCs("CRED").Cap3 <> 0 Then
                mCONCs("CRED").Total = mCONCs("CRED").Cap3
            End If

            ' The net is IMP1 minus SUBS and CRED; SUBN does not take part. For example, 900 -
            ' (200 + 100) = 600 goes to 51 and 51A is 0, while 200 - (150 + 100) = -50 goes to 51A
            ' as a negative value and 51 is 0.
            Dim mRes As Double = mCONCs("IMP1").Total - (mCONCs("SUBS").Total + mCONCs("CRED").Total)
            If (mRes > 0) Then
                mCONCs("51").Total = mRes
                mCONCs("51A").Total = 0
            Else
                mCONCs("51").Total = 0
                mCONCs("51A").Total = mRes
            End If

            ' This override runs after the split, so a captured 51 can stand beside a nonzero 51A.
            ' For example, Cap1 = 300 with a net of -50 leaves 51 = 300 and 51A = -50.
            If mCONCs("51").Capturado Then
                If mCONCs("51").Cap1 <> 0 Then
                    mCONCs("51").Total = mCONCs("51").Cap1
                ElseIf mCONCs("51").Cap2 <> 0 Then
                    mCONCs("51").Total = mCONCs("51").Cap2
                ElseIf mCONCs("51").Cap3 <> 0 Then
                    mCONCs("51").Total = mCONCs("51").Cap3
                End If
            End If

            ' 51A accepts a captured value whether or not Capturado is set.
            If mCONCs("51A").Cap1 <> 0 Then
                mCONCs("51A").Total = mCONCs("51A").Cap1
            ElseIf mCONCs("51A").Cap2 <> 0 Then
                mCONCs("51A").Total = mCONCs("51A").Cap2
            ElseIf mCONCs("51A").Cap3 <> 0 Then
                mCONCs("51A").Total = mCONCs("51A").Cap3
            End If




        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Este reglamento se dejará de usar a partir del 1ro. ENE-2019
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Marginal-factor method: tax on 30 days of salary is the base. For concepts 30, 21 and 29
        ' with Reglamento 86, the annual taxable part is projected to 30 days, the extra tax on
        ' base plus projection is divided by the projection, and that ratio is applied to the
        ' whole annual amount. The results add up into 51B.
        Dim mCONCs As CLS_COLLECTION_CONCEPTOS
        Dim mISPTPROY As Double
        Dim mISPTCALC As Double
        Dim mSALBIM As Double
        Dim mSALBIMProy As Double
        Dim mSALBIMProy30 As Double
        Dim mRESDIF As Double
        Dim mFACTORCAL As Double
        Dim mFACTORDIAS As Double
        Dim mISPT30 As Double
        Dim mISPT30PROY As Double
        Dim mISPTEX30 As Double
        Dim mISPTEX30PROY As Double
        Dim mISPTEX21 As Double
        Dim mISPTCalculado As Double
        Dim mDiasFactor1 As Integer
        Dim oIsptFactor1 As New CLS_IMPUESTOS
        Dim oIsptFactor2 As New CLS_IMPUESTOS
        Dim oIsptFactor3 As New CLS_IMPUESTOS

        Try
            mCONCs = mCONCEPTOS

            mISPTCalculado = 0
            mISPT30 = 0
            mISPTEX21 = 0
            mISPT30PROY = 0

            mDiasFactor1 = 30

            ' For example, SueldoDiario 400 gives a base mSALBIM of 12000.
            mSALBIM = mTRABAJADOR.SueldoDiario * mDiasFactor1

            'Este bloque calcula el ISPT unicamente para fines del factor
            oIsptFactor1.CalculoReglamento113SinSubsEmp_(mSALBIM)

            'AQUI SE calculO el reglamento
            If mCONCs("30").Reglamento = 86 Then
                ' When 51B is captured, its Cap1 is used in place of the concept-30 computation,
                ' and 51B.Total also ends up as Cap1 further down.
                If mCONCs("51B").Capturado Then
                    mISPT30 = mCONCs("51B").Cap1
                Else
                    ' Only the non-exempt part of concept 30 is projected: (Total - EX30) / 365 *
                    ' 30.
                    mISPTEX30 = mCONCs("30").Total - mCONCs("EX30").Total
                    mISPTEX30PROY = ((mISPTEX30 / 365) * mDiasFactor1)
                    mSALBIMProy30 = mSALBIM + mISPTEX30PROY

                    oIsptFactor2.CalculoReglamento113SinSubsEmp_(mSALBIMProy30)
                    mRESDIF = oIsptFactor2.ISPT - oIsptFactor1.ISPT
                    ' A zero projection would make the factor a zero division, so that case
                    ' contributes 0 instead.
                    If mISPTEX30PROY <> 0 Then
                        mFACTORCAL = mRESDIF / mISPTEX30PROY
                        mISPT30 = mISPTEX30 * mFACTORCAL
                    Else
                        mISPT30 = 0
                    End If
                    'compensar 
                    If (mCONCs("890Z").Capturado Or mCONCs("590Z").Capturado) And (mCONCs("890Z").Cap1 <> 0 Or mCONCs("590Z").Cap1 <> 0) Then
                        ' Concept 30's tax is dropped when either 890Z or 590Z is captured and
                        ' either has a nonzero Cap1; the two tests need not hold for the same
                        ' concept.
                        mISPT30 = 0
                    End If
                End If
            Else
                mISPT30 = 0
            End If

            If mCONCs("21").Reglamento = 86 Then
                mISPTPROY = mCONCs("21").Total - mCONCs("EX21").Total
                ' For example, 21.Total 7300 with EX21 0 projects to 600. If the tax on 12000 is
                ' 1000 and on 12600 is 1120, the factor is 0.2 and the concept adds 7300 * 0.2 =
                ' 1460.
                mISPTCALC = ((mISPTPROY / 365) * mDiasFactor1)
                mSALBIMProy = mSALBIM + mISPTCALC

                ' oIsptFactor3 is reused for concepts 21 and 29, so each difference is taken right
                ' after its own call, before the next call.
                oIsptFactor3.CalculoReglamento113SinSubsEmp_(mSALBIMProy)
                mRESDIF = oIsptFactor3.ISPT - oIsptFactor1.ISPT
                If mISPTCALC <> 0 Then
                    mFACTORCAL = mRESDIF / mISPTCALC
                    mISPTEX21 = mISPTPROY * mFACTORCAL
                Else
                    mISPTEX21 = 0
                End If
            Else
                mISPTEX21 = 0
            End If

            If mCONCs("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total, with no exempt amount subtracted as for 21 and
                ' 30.
                mISPTPROY = mCONCs("29").Total
                mISPTCALC = ((mISPTPROY / 365) * mDiasFactor1)
                mSALBIMProy = mSALBIM + mISPTCALC

                oIsptFactor3.CalculoReglamento113SinSubsEmp_(mSALBIMProy)
                mRESDIF = oIsptFactor3.ISPT - oIsptFactor1.ISPT
                If mISPTCALC <> 0 Then
                    mFACTORCAL = mRESDIF / mISPTCALC
                    mISPTCalculado = mISPTPROY * mFACTORCAL
                Else
                    mISPTCalculado = 0
                End If
            Else
                mISPTCalculado = 0
            End If

            If mCONCs("51B").Capturado Then
                mCONCs("51B").Total = mCONCs("51B").Cap1
            Else
                ' The sum of the contributions is clamped at 0, so a negative result never reaches
                ' 51B.Total.
                mCONCs("51B").Total = mISPT30 + mISPTEX21 + mISPTCalculado + mISPT30PROY
                If mCONCs("51B").Total < 0 Then
                    mCONCs("51B").Total = 0
                End If
            End If

            ' Periods that are IsEspecial but not IsEspecial2 zero these totals. If d_51_ISPT_SA_
            ' runs later, it writes them again.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                mCONCs("51A").Total = 0
                mCONCs("51").Total = 0
                mCONCs("IMP1").Total = 0
                mCONCs("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CALDENOR2_029.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 51C ends the method with its first nonzero Cap, or with 0 when all are zero.
    ''' Otherwise the tax rate on one month of salary is applied to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDias As Integer
        Dim mSUELDODIARIO As Double
        Dim mPGR3 As Double
        Dim mFACTOR As Double = 0
        Dim mISPT As Double
        Dim oISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            Dim oConcepto51C As CLS_CONCEPTO = mCONCEPTOS("51C")

            If oConcepto51C.Capturado Then
                If oConcepto51C.Cap1 <> 0 Then
                    oConcepto51C.Total = oConcepto51C.Cap1
                    Exit Function
                ElseIf oConcepto51C.Cap2 <> 0 Then
                    oConcepto51C.Total = oConcepto51C.Cap2
                    Exit Function
                ElseIf oConcepto51C.Cap3 <> 0 Then
                    oConcepto51C.Total = oConcepto51C.Cap3
                    Exit Function
                Else
                    oConcepto51C.Total = 0
                    Exit Function
                End If
            End If

            ' The month length comes from the period's start date. For example, a 31-day month
            ' with SueldoDiario 400 gives a base of 12400; a tax of 1240 gives a factor of 0.1,
            ' and PGR3 5000 gives 500.
            mDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSUELDODIARIO = mTRABAJADOR.SueldoDiario * mDias

            'CALCULAMOS EL ISPT
            oISPT.CalculoReglamento113SinSubsEmp_(mSUELDODIARIO)

            'UNA VEZ OBTENIDOS LOS VALORES DEL ISPT CALCULAMOS EL FACTOR
            mFACTOR = (oISPT.ISPT / mSUELDODIARIO)

            mPGR3 = mCONCEPTOS("PGR3").Total
            mISPT = mPGR3 * mFACTOR

            ' A negative result is moved to concept 800 as a positive amount and 51C is set to 0.
            If mISPT < 0 Then
                mCONCEPTOS("800").Total = mISPT * -1
                oConcepto51C.Total = 0
            Else
                oConcepto51C.Total = mISPT
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only Cap1 of a captured 51D is used: a negative value goes to 890Z.Total as its absolute
    ''' value and a positive one to 590Z.Total. 51D is then fully reset and marked not captured, so
    ''' a second run on the same collection changes nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConcepto51D As CLS_CONCEPTO = mCONCEPTOS("51D")

            If oConcepto51D.Capturado Then
                If oConcepto51D.Cap1 <> 0 Then
                    If oConcepto51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = oConcepto51D.Cap1 * -1
                    ElseIf oConcepto51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = oConcepto51D.Cap1
                    End If
                End If

                mCONCEPTOS("51D").Cap1 = 0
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
    ''' <summary>
    ''' Copies the first nonzero Cap into 51B.Total without checking Capturado; when all three are
    ''' zero the existing Total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1 (0 when Cap1 is 0) and skips the balances. Otherwise each 51C
    ''' balance adds its instalment to the Total already there.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oSaldo As CLS_SALDOS
        Dim mIMPORTE As Double
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                    Exit Function
                Else
                    mCONCEPTOS("51C").Total = 0
                    Exit Function
                End If
            End If


            If Not mSALDOS Is Nothing Then
                For Each oSaldo In mSALDOS
                    If oSaldo.ClaveConcepto = "51C" Then
                        ' For example, Saldo 1000 and Descuento 300 add 300 and leave Saldo 700,
                        ' while Saldo 200 and Descuento 300 add only 200 and leave Saldo 0. With
                        ' several matching balances the totals add up, but Saldo keeps only the
                        ' last one's remainder.
                        mIMPORTE = oSaldo.Saldo - oSaldo.Descuento
                        mCONCEPTOS("51C").Total += IIf(mIMPORTE > 0, oSaldo.Descuento, oSaldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(mIMPORTE > 0, mIMPORTE, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero Cap1, Cap2 or Cap3 into 51E.Total regardless of Capturado; when all
    ''' three are zero the Total stays as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' When captured, Total becomes Cap1 even if Cap1 is 0; Exento and Gravado are always cleared,
    ''' captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Same capture rule as for 51B: a captured Cap1 is copied as is, and both exempt and taxable
    ''' parts are always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 51D follows the same rule; nothing here routes it to 890Z or 590Z as
    ''' d_51D_AjusteAnualIspt does.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured 51E takes Cap1 even when it is 0; uncaptured, its Total stays as it was, and
    ''' Exento and Gravado are zeroed either way.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Always overwrites 51G with 10% of 01A and ignores captured values.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONCs As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mCONCsANUAL As CLS_COLLECTION_CONCEPTOS
        Dim tb As DataTable
        Dim mLimInf As Double
        Dim mCuotaFija As Double
        Dim mExcedente As Double
        Dim mISPTHONOS As Double
        Dim mLimiteInfSubs As Double
        Dim mCuotaFijaSubs As Double
        Dim mExcedenteSubs As Double
        Dim mSubsidio As Double
        Dim mISR_HONO As Double


        Dim mTOTA_ING As Double
        Dim mISR_ING As Double

        Try
            mTRAB = mTRABAJADOR
            mCONCs = mCONCEPTOS
            mPER = mPERIODO
            mCONCsANUAL = mANUALES

            mTOTA_ING = mCONCs("01A").Total

            ' For example, 01A.Total 20000 gives 2000.
            mISPTHONOS = mTOTA_ING * 0.1
            mCONCs("51G").Total = mISPTHONOS

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51H takes Cap1; Exento and Gravado are always set to 0.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured 51I takes Cap1; Exento and Gravado are always set to 0.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1

                Else
                    ' Stored as a negative amount: 01A.Total 20000 gives -3200.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1

                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1

                Else
                    ' Reads 51J.Total, so 51J must be computed first. Two thirds of 51J with the
                    ' sign flipped: 51J = -3200 gives 51F = 2133.33, a positive value.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1

                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
