' Computes payroll concept totals for one worker and period by reading and writing entries of a
' shared concept collection keyed by codes such as "PGR1", "IMP1", "CRED", "51" and "51A". The
' reimbursement method adds its amount into "PGR1", and five of the tax methods then read that
' value as their taxable base, so it has to run before them. Those five methods look up bracket
' rows from CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, produce "IMP1" and "CRED", and split the
' difference between them into "51" or "51A". Values captured by hand (Capturado, Cap1, Cap2,
' Cap3) override computed totals at several points. Any exception is shown in a message box
' instead of propagating.
Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

#Region "  RECIBOS FIJOS "
    ''' <summary>
    ''' REMBOLSO DE INFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <returns></returns>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Takes the first nonzero captured value, in the order Cap1, Cap2, Cap3, as the 56B total.
        ' When all three are zero, Total keeps whatever it held before this call.
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' Adds 56B into PGR1 on every call, so a second call for the same period adds the
                ' amount again. This must run before the methods that read PGR1 as their taxable
                ' base.
                .Item("PGR1").Total += .Item("56B").Total
                ' The whole amount is treated as taxable: with Exento forced to zero, Gravado
                ' equals Total. For example, a 500 reimbursement gives Gravado 500.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            ' Errors are only shown to the user. Totals written to the collection before the
            ' failure stay as they are, and the caller continues.
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Impuestos sobre Remuneraciones "

    'PTU
    'Issste
    'Reglamento Art. 85-Art. 86
#End Region

#Region " Agui "

    ''' <summary>
    ''' REGLAMENTO_86_PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks>
    ''' DEFINE LOS CONCEPTOS DE INGRESOS
    ''' </remarks>
    ''' <history>
    ''' Marzo 2009
    ''' </history>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes 51B for each accumulated concept whose Reglamento is 86. It takes the tax on
        ' the monthly salary plus a monthly share of the concept, subtracts the tax on the salary
        ' alone, divides by that share to get a rate, and applies the rate to the whole
        ' accumulated amount.
        Try
            With mCONCEPTOS
                Dim mDaysInMonth As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is the daily salary times 30, so 400 per day gives 12000.
                Dim mSUELDO As Double = mTRABAJADOR.SueldoDiario * 30
                Dim mAcumulado As Double ' VALOR DEL CONCEPTO ACUMULADO
                Dim mAfectado As Double ' VALOR DEL CONCEPTO ACTUAL
                Dim mImpuestoConConcepto1 As Double
                Dim mImpuestoConConcepto2 As Double
                Dim mp_ImpuestoConConcepto1 As Double
                Dim oImpuestosDiasPago As New CLS_IMPUESTOS
                Dim oImpuestosMensuales As New CLS_IMPUESTOS
                Dim oImpuestosDiasPagoMensual As New CLS_IMPUESTOS
                Dim mImpuestoMensualSinConcepto, mBaseMensual, mImpuestoMensualConConcepto As Double
                Dim mTasaImpuestoConConcepto1 As Double
                '-------------------------------------------------------------------
                mImpuestoConConcepto2 = 0
                mImpuestoConConcepto1 = 0
                ' The tax on the salary alone is computed once. Its ISPT is then the subtrahend
                ' for every concept below.
                oImpuestosDiasPago.CalculoReglamento113_(mSUELDO)
                '--------------------------------------------------------------------
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    '--------------------------------------------
                    '08A
                    If .Item("08A").Reglamento = 86 Then
                        ' Worked example: a total of 36500 gives a monthly share of 36500 / 365 ×
                        ' 30.4 = 3040. The tax is then computed on 12000 + 3040 = 15040. If that
                        ' tax is 608 above the tax on 12000, the rate is 608 / 3040 = 0.2 and the
                        ' concept adds 36500 × 0.2 = 7300.
                        mAcumulado = .Item("08A").Total
                        mBaseMensual = mAcumulado / 365 * 30.4
                        mImpuestoMensualConConcepto = mSUELDO + mBaseMensual
                        oImpuestosDiasPagoMensual.CalculoReglamento113_(mImpuestoMensualConConcepto)
                        ' The same CLS_IMPUESTOS instance is recalculated for each concept. ISPT
                        ' is read right after each call, so only the latest calculation counts.
                        mp_ImpuestoConConcepto1 = oImpuestosDiasPagoMensual.ISPT - oImpuestosDiasPago.ISPT
                        ' A zero monthly share (a concept total of zero) would make the rate a
                        ' division by zero, so the concept contributes nothing instead.
                        If mBaseMensual <> 0 Then
                            mTasaImpuestoConConcepto1 = mp_ImpuestoConConcepto1 / mBaseMensual
                            ' The 08A result is kept alone in mImpuestoConConcepto1, while 31 and
                            ' 31A accumulate in mImpuestoConConcepto2. Both are added together at
                            ' the end.
                            mImpuestoConConcepto1 = mAcumulado * mTasaImpuestoConConcepto1
                        Else
                            mImpuestoConConcepto1 = 0
                        End If
                    Else
                        mImpuestoConConcepto1 = 0
                    End If

                    '--------------------------------------------
                    '31
                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part above EX31 is used, so the accumulated amount is
                        ' 31 minus EX31. When EX31 is larger, the base is negative and goes
                        ' through the same steps.
                        mAcumulado = .Item("31").Total - .Item("EX31").Total
                        mBaseMensual = mAcumulado / 365 * 30.4
                        mImpuestoMensualConConcepto = mSUELDO + mBaseMensual
                        oImpuestosDiasPagoMensual.CalculoReglamento113_(mImpuestoMensualConConcepto)
                        mp_ImpuestoConConcepto1 = oImpuestosDiasPagoMensual.ISPT - oImpuestosDiasPago.ISPT
                        If mBaseMensual <> 0 Then
                            mTasaImpuestoConConcepto1 = mp_ImpuestoConConcepto1 / mBaseMensual
                            ' Uses += so that the 31 and 31A results add up. mImpuestoConConcepto2
                            ' is set to zero before either branch runs.
                            mImpuestoConConcepto2 += mAcumulado * mTasaImpuestoConConcepto1
                        Else
                            mImpuestoConConcepto2 += 0
                        End If

                    Else
                        mImpuestoConConcepto2 += 0
                    End If

                    '--------------------------------------------
                    '31A
                    If .Item("31A").Reglamento = 86 Then
                        ' 31A repeats the same marginal-rate steps on its full total, with no
                        ' exempt part subtracted.
                        mAcumulado = .Item("31A").Total
                        mBaseMensual = mAcumulado / 365 * 30.4
                        mImpuestoMensualConConcepto = mSUELDO + mBaseMensual
                        oImpuestosDiasPagoMensual.CalculoReglamento113_(mImpuestoMensualConConcepto)
                        mp_ImpuestoConConcepto1 = oImpuestosDiasPagoMensual.ISPT - oImpuestosDiasPago.ISPT
                        If mBaseMensual <> 0 Then
                            mTasaImpuestoConConcepto1 = mp_ImpuestoConConcepto1 / mBaseMensual
                            mImpuestoConConcepto2 += mAcumulado * mTasaImpuestoConConcepto1
                        Else
                            mImpuestoConConcepto2 += 0
                        End If
                    Else
                        mImpuestoConConcepto2 += 0
                    End If
                    ' 51B is the sum of the three per-concept amounts. A negative sum is clipped
                    ' to zero.
                    .Item("51B").Total = mImpuestoConConcepto2 + mImpuestoConConcepto1
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With
        Catch ex As Exception
            ' The message names the method but not the worker, unlike the tax methods below.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula ISPT
    ''' </summary>
    ''' <param name="mTrabajador">Clase Trabajador</param>
    ''' <param name="mPeriodo">Clase Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos del periodo</param>
    ''' <remarks>Calcula el impuesto tomando en cuenta la tabla de Impuestos</remarks>
    ''' <history>2 Mayo 2007</history>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the period tax straight from the table named by the period, with no projection.
        ' Both the tax and the subsidy come from CLS_IMPUESTOS helpers applied to PGR1 as it
        ' stands.
        Try
            With mCONCEPTOS
                Const GRAVABLE_MENSUAL As Integer = 1
                Dim mBaseImpuesto As Double
                Dim mIspt As Double
                Dim mRetencionIspt As Double
                Dim mSubsidioIspt As Double
                '------------------------------------------------------------------ BASES GRAVABLES
                mBaseImpuesto = .Item("PGR1").Total ' *** BASE GRAVABLE DEL IMPUESTO
                '---------------------------------------------------------------------------------
                '------------------------------------------------------------------------------ ISR RETENIDO
                mIspt = 0
                mSubsidioIspt = 0
                ' A zero or negative base leaves tax and subsidy at zero. IMP1 and CRED are then
                ' reset to zero rather than keeping earlier values.
                If mBaseImpuesto > 0 Then
                    ' Tabla_Ispt is trimmed first, so surrounding spaces are never part of the
                    ' table name passed to the lookup.
                    mIspt = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseImpuesto)
                    mSubsidioIspt = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseImpuesto)

                End If
                .Item("IMP1").Total = mIspt


                ' The subsidy from the table is stored under CRED, so the retention split below
                ' works the same way as in the other methods.
                .Item("CRED").Total = mSubsidioIspt
                ' Retention is IMP1 minus CRED. IMP1 800 and CRED 300 give 51 = 500 and 51A = 0,
                ' while IMP1 200 and CRED 300 give 51 = 0 and 51A = −100.
                mRetencionIspt = .Item("IMP1").Total - .Item("CRED").Total
                ' When the difference is exactly zero, neither branch runs, so 51 and 51A keep the
                ' values they held before this call.
                If mRetencionIspt > 0 Then
                    .Item("51").Total = mRetencionIspt
                    .Item("51A").Total = 0
                ElseIf mRetencionIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRetencionIspt
                End If
                '----------------------------------------------------------------------------- AJUSTE MANUAL AL SUBSIDIO
                '51
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                '51A
                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            ' The worker's trimmed Clave is included so the failing record can be found.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula ISPT
    ''' </summary>
    ''' <param name="mTrabajador">Clase Trabajador</param>
    ''' <param name="mPeriodo">Clase Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos del periodo</param>
    ''' <remarks>Proyecta el impuesto tomando en cuenta la tabla de Impuestos</remarks>
    ''' <history>2 Mayo 2007</history>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Outside the period that closes the month, this projects taxable income to the
        ' DiasProyecta span from gPARAMS02, taxes it with the bracket rows, and prorates the tax
        ' back to the days active. In the closing period, it taxes the month's accumulated income
        ' plus this period's and subtracts the tax already booked in the month.
        Try
            With mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Const PERIODOS_AÑO As Integer = 24
                Const PERIODOS_MES_ As Integer = 2
                Const GRAVABLE_MENSUAL As Integer = 1
                Const CATEGORIA As String = "QUINCENAL"
                Const DIAS_CONVERSION As Integer = 15

                Dim mDVIG As Double
                Dim mSEPD As Double
                Dim mNOMI_PER As Double
                Dim mPER_CATE As Double
                Dim mPER_IMPT As Double
                Dim mNOMI_IMP As Double
                Dim mDT_IMSS As System.Data.DataTable
                Dim mFI_IMSSt As Double
                Dim mIntegradoDiario As Double
                Dim mFI_IMSSp As Double
                Dim mTRES_ACT_IMSS As Double
                Dim mTRES_ACT_INFONAVIT As Double
                Dim mCATEGORIA_DATASET As Double
                Dim mDIAS_PAGO As Double

                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mPartida As Double
                Dim mLimiteInferiorImpuesto As Double
                Dim mCuotaFijaImpuesto As Double
                Dim mCuotaFijaSubsidio As Double
                Dim mCuotaFijaCredito As Double
                Dim mBaseGravableImpuesto As Double
                Dim mTasaExcedenteImpuesto As Double
                Dim mSubsidio As Double
                Dim mExcedenteSubsidio As Double
                Dim mCredito As Double
                Dim mExcedenteCredito As Double
                Dim mIspt, mIsptLeyva As Double
                Dim mRetencionIspt As Double
                Dim mSubsidioIspt As Double
                Dim mCreditoIspt As Double
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                '------------------------------------------------------------------- DIAS DE TRABAJO
                mCATEGORIA_DATASET = gPARAMS02.DiasProyecta
                '-------------------------------------------------------------------------------------
                '------------------------------------------------------------------ BASES GRAVABLES
                mTRES_ACT_IMSS = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total ' NUMERO DE DIAS QUE EL TRABAJADOR ESTUVO EN ACTIVOS
                mTRES_ACT_IMSS -= .Item("DAUS").Total
                ' The same day sum is taken from the month-to-date accumulators in mANUALES. This
                ' lets mDIAS_PAGO cover the month so far plus this period.
                mTRES_ACT_INFONAVIT = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                mTRES_ACT_INFONAVIT -= mANUALES.Item("DAUS").AcumuladoMensual


                ' mDIAS_PAGO is the divisor of the projected base. For example, 15 earlier days
                ' plus 13 now gives 28.
                mDIAS_PAGO = mTRES_ACT_IMSS + mTRES_ACT_INFONAVIT ' NUMERO DE DIAS QUE EL TRABAJADOR ESTUVO EN ACTIVOS
                If .Item("PGR1").Total > 0 Then
                    If mPERIODO.IsMesFin = True Then
                        ' If no days are active in this period, the base is zero even when PGR1 is
                        ' positive. IIf evaluates both arguments, so the division on the other
                        ' branch is always computed; with Double arithmetic a zero divisor gives
                        ' Infinity or NaN rather than an exception.
                        mBaseGravableImpuesto = IIf(mTRES_ACT_IMSS > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0) ' *** BASE GRAVABLE DEL IMPUESTO
                    Else
                        ' Worked example: PGR1_anterior 5000 and PGR1 5200 over 30 days, with
                        ' DiasProyecta 30.4, gives 10200 / 30 × 30.4 = 10336.
                        mBaseGravableImpuesto = IIf(mTRES_ACT_IMSS > 0, ((mTRABAJADOR_.PGR1_anterior + .Item("PGR1").Total) / mDIAS_PAGO * mCATEGORIA_DATASET), 0) ' *** BASE GRAVABLE DEL IMPUESTO
                    End If
                    ' A nonzero captured PGR1, checked in Cap1, Cap2, Cap3 order, replaces both
                    ' the period total and the base. The capture is then taxed directly, with no
                    ' projection.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBaseGravableImpuesto = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mBaseGravableImpuesto = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mBaseGravableImpuesto = .Item("PGR1").Total
                    End If
                    ' The rows are selected by the base. The 113 row supplies LimiteInferior,
                    ' CuotaFija and Excedente for IMP1, and the 115 row supplies CuotaFija for
                    ' CRED.
                    mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravableImpuesto)
                    mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravableImpuesto)
                    mTablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravableImpuesto)
                    mLimiteInferiorImpuesto = mTablaImpuestos.LimiteInferior
                    mCuotaFijaImpuesto = mTablaImpuestos.CuotaFija
                    mTasaExcedenteImpuesto = mTablaImpuestos.Excedente / 100

                    ' Bracket formula: (base − lower limit) × excess rate + fixed fee. For
                    ' example, base 10336, limit 10000, Excedente 10 and fee 500 give 336 × 0.10 +
                    ' 500 = 533.6.
                    mIspt = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto) + mCuotaFijaImpuesto
                    ' In the closing period, the tax already booked in IMP1 this month is
                    ' subtracted. In other periods, the projected tax is prorated to active days:
                    ' 533.6 / 30.4 × 13 ≈ 228.18.
                    If mPERIODO.IsMesFin = True Then
                        mIspt -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        mIspt = mIspt / mCATEGORIA_DATASET * mTRES_ACT_IMSS
                    End If
                    .Item("IMP1").Total = mIspt
                    ' A captured IMP1 takes Cap1 unconditionally, even when it is zero. There is
                    ' no Cap2 or Cap3 fallback here.
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    ' SUBS is zeroed whenever PGR1 is positive. This method carries the whole
                    ' offset in CRED.
                    .Item("SUBS").Total = 0

                    mCuotaFijaCredito = mTablaCredito.CuotaFija

                    ' In the closing period, the credit is the fixed credit minus the credit
                    ' already booked this month, prorated by active days over the period's Dias.
                    ' For example, (400 − 200) / 15 × 13 ≈ 173.33. Otherwise, it is the fixed
                    ' credit over the projection span times active days.
                    If mPERIODO.IsMesFin = True Then
                        mCuotaFijaCredito -= mANUALES.Item("CRED").AcumuladoMensual
                        mCuotaFijaCredito = mCuotaFijaCredito / mPERIODO.Dias * mTRES_ACT_IMSS
                    Else
                        mCuotaFijaCredito = (mCuotaFijaCredito / mCATEGORIA_DATASET) * mTRES_ACT_IMSS
                    End If
                    .Item("CRED").Total = mCuotaFijaCredito
                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    ' With no taxable income, all three totals are zeroed. Their difference is
                    ' then zero, so 51 and 51A keep their previous values.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                mRetencionIspt = .Item("IMP1").Total - .Item("CRED").Total
                If mRetencionIspt > 0 Then
                    .Item("51").Total = mRetencionIspt
                    .Item("51A").Total = 0
                ElseIf mRetencionIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRetencionIspt
                End If
                '----------------------------------------------------------------------------- AJUSTE MANUAL AL SUBSIDIO
                '51
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                '51A
                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proyecta el impuesto en el mes
    ''' </summary>
    ''' <param name="mTrabajador">Clase Trabajador</param>
    ''' <param name="mPeriodo">Clase Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos del periodo</param>
    ''' <remarks>Proyección del impuesto</remarks>
    ''' <history>8 Octubre 2007</history>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Assumes the current PGR1 repeats in every remaining period of the month and taxes that
        ' projected month total. It then subtracts the tax and credit already booked this month
        ' and spreads what is left evenly over the remaining periods.
        Try
            With mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mBaseGravableImpuesto As Double
                Dim mIspt, mIsptLeyva As Double
                Dim mCredito As Double
                Dim mRetencionIspt As Double
                Dim mSubsidioIspt As Double
                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mSubsidio As Double
                Dim mCuotaFijaCredito As Double
                Dim mTasaExcedenteImpuesto As Double
                Dim mExcedenteSubsidio As Double
                Dim mLimiteInferiorImpuesto As Double
                Dim mCuotaFijaImpuesto As Double
                ' Counts the remaining periods, this one included. SecuenciasMes 2 with
                ' SecuenciaActual 1 gives 2, and the last period gives 1. A non-positive count is
                ' forced to 1, so the later divisions never divide by zero or flip sign.
                Dim mPeriodos As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                If mPeriodos <= 0 Then mPeriodos = 1

                '------------------------------------------------------------------ BASES GRAVABLES
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseGravableImpuesto = .Item("PGR1").Total
                Else
                    ' Example: PGR1 5000 with 2 periods left and 4800 already accumulated gives a
                    ' base of 5000 × 2 + 4800 = 14800.
                    mBaseGravableImpuesto = .Item("PGR1").Total * mPeriodos + mANUALES.Item("PGR1").AcumuladoMensual
                End If
                '----------------------------------------------------------------------------- ISR RETENIDO
                If .Item("PGR1").Total > 0 Then
                    mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravableImpuesto)
                    mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravableImpuesto)
                    mTablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravableImpuesto)
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimiteInferiorImpuesto = mTablaImpuestos.LimiteInferior
                        mCuotaFijaImpuesto = mTablaImpuestos.CuotaFija
                        mTasaExcedenteImpuesto = mTablaImpuestos.Excedente / 100

                        mIspt = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto) + mCuotaFijaImpuesto
                        ' IMP1 first holds the month's remaining tax: the projected month tax
                        ' minus tax already booked. It is divided across the remaining periods
                        ' further down.
                        .Item("IMP1").Total = mIspt - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCuotaFijaCredito = mTablaCredito.CuotaFija
                        ' The credit follows the same pattern: the 115 row's fixed credit minus
                        ' the credit already booked this month.
                        .Item("CRED").Total = mCuotaFijaCredito - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Both amounts are divided by mPeriodos, captured ones included, so a captured
                    ' Cap1 is also treated as a month amount. For example, a remaining tax of 1200
                    ' over 2 periods gives 600 now.
                    .Item("IMP1").Total = .Item("IMP1").Total / mPeriodos
                    .Item("CRED").Total = .Item("CRED").Total / mPeriodos
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    ' Unlike the positive branch, this branch also clears SUBS.
                    .Item("SUBS").Total = 0
                End If
                ' The split follows the same rule as the other methods. A difference of exactly
                ' zero leaves 51 and 51A untouched.
                mRetencionIspt = .Item("IMP1").Total - .Item("CRED").Total
                If mRetencionIspt > 0 Then
                    .Item("51").Total = mRetencionIspt
                    .Item("51A").Total = 0
                ElseIf mRetencionIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRetencionIspt
                End If
                '----------------------------------------------------------------------------- AJUSTE MANUAL AL SUBSIDIO
                '51
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                '51A
                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proyecta el impuesto en el mes
    ''' </summary>
    ''' <param name="mTrabajador">Clase Trabajador</param>
    ''' <param name="mPeriodo">Clase Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos del periodo</param>
    ''' <remarks>Proyección del impuesto</remarks>
    ''' <history>12 Diciembre 2007</history>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Builds a projected month base from the income so far plus the daily salary for the days
        ' still to come, then taxes it with the bracket rows. Outside the closing period, it
        ' prorates the tax and credit over the remaining days by the days worked now. The steps
        ' differ for Categoria SEMANAL and QUINCENAL.
        Try
            With mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mBaseGravableImpuesto As Double
                Dim mIspt, mIsptLeyva As Double
                Dim mCredito As Double
                Dim mRetencionIspt As Double
                Dim mSubsidioIspt As Double
                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = Nothing
                Dim mSubsidio As Double
                Dim mCuotaFijaCredito As Double
                Dim mTasaExcedenteImpuesto As Double
                Dim mExcedenteSubsidio As Double
                Dim mLimiteInferiorImpuesto As Double
                Dim mCuotaFijaImpuesto As Double
                ' Same remaining-period count as in d_51_ISPT_Proyecta, held as a Double so the
                ' day arithmetic below stays in floating point.
                Dim mPeriodos As Double = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                Dim mBase As Double
                If mPeriodos <= 0 Then mPeriodos = 1
                ' The period length in days is 7 for SEMANAL and 15 for any other Categoria. IIf
                ' returns Object, which is converted to Integer here.
                Dim mTimeCompare As Integer = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                ' Days after this period. In a non-closing period, this is the remaining periods
                ' times the period length, minus one period: QUINCENAL with 2 periods left gives
                ' 30 − 15 = 15. In the closing period it is 0, so no future salary is added.
                Dim mDaysAnt As Double = IIf(mPERIODO.IsMesFin = True, 0, (mPeriodos * mTimeCompare))
                If mDaysAnt > 0 Then
                    mDaysAnt -= mTimeCompare
                End If
                ' mDays keeps the full remaining span including this period (30 in that example)
                ' and is the proration divisor. It is 0 in the closing period, where only branches
                ' that do not divide by it run.
                Dim mDays As Double = IIf(mPERIODO.IsMesFin = True, 0, (mPeriodos * mTimeCompare))
                ' The month length used to scale a negative closing-month 51A is sequences in the
                ' month times period length, for example 2 × 15 = 30.
                Dim mBaseImpuestoDivisor As Integer = mPERIODO.SecuenciasMes * mTimeCompare
                ' Days worked this period are DVIG + SEPD + DVAC. mTesone_ adds the month-to-date
                ' accumulators and is held as an Integer, so fractional days are rounded on
                ' conversion.
                Dim mTesone As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                Dim mTesone_ As Integer = mTesone + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                '------------------------------------------------------------------ BASES GRAVABLES
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseGravableImpuesto = .Item("PGR1").Total
                Else
                    ' Example: PGR1 6000, 5800 accumulated this month, daily salary 400 and 15
                    ' future days give 6000 + 5800 + 6000 = 17800.
                    mBaseGravableImpuesto = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDaysAnt)
                End If
                '----------------------------------------------------------------------------- ISR RETENIDO
                If .Item("PGR1").Total > 0 Then
                    mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravableImpuesto)
                    mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravableImpuesto)
                    mTablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravableImpuesto)
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimiteInferiorImpuesto = mTablaImpuestos.LimiteInferior
                        mCuotaFijaImpuesto = mTablaImpuestos.CuotaFija
                        mTasaExcedenteImpuesto = mTablaImpuestos.Excedente / 100

                        mIspt = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto) + mCuotaFijaImpuesto
                        ' SEMANAL non-closing periods prorate the month's tax after subtracting
                        ' tax already booked. QUINCENAL non-closing periods below prorate the full
                        ' projected tax without that subtraction. Both closing branches subtract
                        ' it.
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin = True Then
                                ' When mTesone_ + mTesone is zero, nothing is taxed for the
                                ' period.
                                If mTesone_ + mTesone = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mIspt - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mTesone_ + mTesone = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Example: projected tax 1800 with 600 booked, over 30 days
                                    ' with 15 worked, gives (1800 − 600) / 30 × 15 = 600.
                                    .Item("IMP1").Total = (mIspt - mANUALES.Item("IMP1").AcumuladoMensual) / mDays * mTesone
                                End If
                            End If
                        End If

                        ' A Categoria other than SEMANAL or QUINCENAL matches neither block, so a
                        ' non-captured IMP1 keeps its previous total.
                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin = True Then
                                If mTesone_ + mTesone = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mIspt - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mTesone_ + mTesone = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Example: projected tax 1800 over 30 days with 15 worked
                                    ' gives 1800 / 30 × 15 = 900.
                                    .Item("IMP1").Total = mIspt / mDays * mTesone
                                End If
                            End If
                        End If
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCuotaFijaCredito = mTablaCredito.CuotaFija
                        ' When the 115 row gives no positive fixed credit, proration is skipped.
                        ' Any credit already booked this month is reversed as a negative CRED, so
                        ' 150 booked gives CRED −150.
                        If mCuotaFijaCredito > 0 Then
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin = True Then
                                    If mTesone_ + mTesone = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCuotaFijaCredito - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mTesone_ + mTesone = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        ' SEMANAL subtracts the credit already booked before
                                        ' prorating. For example, (400 − 100) / 30 × 15 = 150.
                                        .Item("CRED").Total = (mCuotaFijaCredito - mANUALES.Item("CRED").AcumuladoMensual) / mDays * mTesone
                                    End If
                                End If
                            End If

                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin = True Then
                                    If mTesone_ + mTesone = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCuotaFijaCredito - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mTesone_ + mTesone = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        ' QUINCENAL prorates the full fixed credit with no
                                        ' subtraction. For example, 400 / 30 × 15 ≈ 200.
                                        .Item("CRED").Total = mCuotaFijaCredito / mDays * mTesone
                                    End If
                                End If
                            End If
                        Else
                            .Item("CRED").Total = 0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If
                Else
                    ' Unlike d_51_ISPT_Proyecta, this branch leaves SUBS as it was.
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A difference of exactly zero leaves 51 and 51A untouched.
                mRetencionIspt = .Item("IMP1").Total - .Item("CRED").Total
                If mRetencionIspt > 0 Then
                    .Item("51").Total = mRetencionIspt
                    .Item("51A").Total = 0
                ElseIf mRetencionIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRetencionIspt
                End If
                ' Outside the closing period, a negative retention is not paid out. 51 and 51A are
                ' cleared and CRED is set equal to IMP1, so the two cancel for this period.
                If mPERIODO.IsMesFin = False And Not .Item("51A").Total = 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                ' In the closing period, a negative 51A is scaled by the month's days worked over
                ' mBaseImpuestoDivisor. For example, −300 with 26 of 30 days gives −300 / 30 × 26
                ' = −260.
                If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total / mBaseImpuestoDivisor) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mTesone)
                End If
                '----------------------------------------------------------------------------- AJUSTE MANUAL AL SUBSIDIO
                '51
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                '51A
                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula ISPT
    ''' </summary>
    ''' <param name="mTrabajador">Clase Trabajador</param>
    ''' <param name="mPeriodo">Clase Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos del periodo</param>
    ''' <remarks></remarks>
    ''' <history>2 Mayo 2007</history>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Taxes a monthly equivalent of PGR1 using a 30.4166-day span and the DNOM plus DPEND
        ' days. It also divides the subsidy row between SUBS and SUBN by gPARAMS02.FactorSubcidio,
        ' then deducts both SUBS and CRED from IMP1.
        Const PERIODOS_AÑO As Integer = 24
        Const PERIODOS_MES As Integer = 2
        Const GRAVABLE_MENSUAL As Integer = 1
        Const CATEGORIA As String = "QUINCENAL"
        Const DIAS_CONVERSION As Integer = 15

        Dim mDVIG As Double
        Dim mSEPD As Double
        Dim mNOMI_PER As Double
        Dim mPER_CATE As Double
        Dim mPER_IMPT As Double
        Dim mNOMI_IMP As Double
        Dim mDT_IMSS As System.Data.DataTable
        Dim mFI_IMSSt As Double
        Dim mIntegradoDiario As Double
        Dim mFI_IMSSp As Double
        Dim mTRES_ACT As Double
        Dim mCATEGORIA_DIAS As Double
        Dim mCATEGORIA_DATASET As Double
        Dim mDIAS_PAGO As Double

        Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = Nothing
        Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = Nothing
        Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = Nothing
        Dim mPartida As Double
        Dim mLimiteInferiorImpuesto As Double
        Dim mCuotaFijaImpuesto As Double
        Dim mCuotaFijaSubsidio As Double
        Dim mCuotaFijaSubsidioNet As Double
        Dim mCuotaFijaCredito As Double
        Dim mBaseGravableImpuesto As Double
        Dim mTasaExcedenteImpuesto As Double
        Dim mSubsidio As Double
        Dim mExcedenteSubsidio As Double
        Dim mCredito As Double
        Dim mExcedenteCredito As Double
        Dim mIspt, mIsptLeyva As Double
        Dim mRetencionIspt As Double
        Dim mSubsidioIspt As Double
        Dim mCreditoIspt As Double

        Try
            With mCONCEPTOS
                '------------------------------------------------------------------- DIAS DE TRABAJO
                mCATEGORIA_DATASET = gPARAMS02.DiasProyecta

                ' The span read from gPARAMS02.DiasProyecta is overwritten right away, so this
                ' method always projects over 30.4166 days.
                mCATEGORIA_DATASET = 30.4166
                '--------------------------------------------------------------------- DIAS PAGO
                mTRES_ACT = .Item("DNOM").Total + .Item("DPEND").Total ' NUMERO DE DIAS QUE EL TRABAJADOR ESTUVO EN ACTIVOS
                ' Example: PGR1 6000 over 15 days gives 6000 / 15 × 30.4166 ≈ 12166.64.
                mBaseGravableImpuesto = .Item("PGR1").Total / mTRES_ACT * mCATEGORIA_DATASET ' *** BASE GRAVABLE DEL IMPUESTO
                ' Unlike the other methods, a captured PGR1 is still converted to the monthly
                ' equivalent before it is taxed.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseGravableImpuesto = .Item("PGR1").Total / mTRES_ACT * mCATEGORIA_DATASET
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mBaseGravableImpuesto = .Item("PGR1").Total / mTRES_ACT * mCATEGORIA_DATASET
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mBaseGravableImpuesto = .Item("PGR1").Total / mTRES_ACT * mCATEGORIA_DATASET
                End If

                '------------------------------------------------------------------------------ ISR RETENIDO
                mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravableImpuesto)
                mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravableImpuesto)
                mTablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravableImpuesto)


                mLimiteInferiorImpuesto = mTablaImpuestos.LimiteInferior
                mCuotaFijaImpuesto = mTablaImpuestos.CuotaFija
                mTasaExcedenteImpuesto = mTablaImpuestos.Excedente / 100

                mIspt = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto) + mCuotaFijaImpuesto
                ' The monthly tax is scaled back to the days paid. For example, 1216.66 / 30.4166
                ' × 15 ≈ 600.
                .Item("IMP1").Total = mIspt / mCATEGORIA_DATASET * mTRES_ACT

                ' A captured IMP1 takes the first nonzero of Cap1, Cap2, Cap3. If all three are
                ' zero, the computed tax stays.
                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ' From here, mLimiteInferiorImpuesto holds the 114 row's limit, while
                ' mTasaExcedenteImpuesto still holds the 113 row's rate.
                mLimiteInferiorImpuesto = mTablaSubsidio.LimiteInferior
                mCuotaFijaSubsidio = mTablaSubsidio.CuotaFija
                mExcedenteSubsidio = mTablaSubsidio.Excedente / 100

                ' The gross subsidy is (base − limit) × rate × subsidy percentage + fixed fee.
                ' FactorSubcidio decides the SUBS share and the rest goes to SUBN. For example,
                ' gross 500 with factor 0.8 gives 400 and 100, each then prorated by days paid.
                mSubsidioIspt = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto * mExcedenteSubsidio + mCuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
                mCuotaFijaSubsidioNet = ((mBaseGravableImpuesto - mLimiteInferiorImpuesto) * mTasaExcedenteImpuesto * mExcedenteSubsidio + mCuotaFijaSubsidio) - mSubsidioIspt
                .Item("SUBS").Total = mSubsidioIspt / mCATEGORIA_DATASET * mTRES_ACT
                .Item("SUBN").Total = mCuotaFijaSubsidioNet / mCATEGORIA_DATASET * mTRES_ACT

                mCuotaFijaCredito = mTablaCredito.CuotaFija
                .Item("CRED").Total = mCuotaFijaCredito / mCATEGORIA_DATASET * mTRES_ACT
                ' CRED overrides apply whenever a Cap is nonzero, without checking Capturado.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Both SUBS and CRED are subtracted here. A zero or negative difference goes to
                ' 51A, so both 51 and 51A are always overwritten.
                mRetencionIspt = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If mRetencionIspt > 0 Then
                    .Item("51").Total = mRetencionIspt
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mRetencionIspt
                End If

                '----------------------------------------------------------------------------- AJUSTE MANUAL AL SUBSIDIO
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' 51A overrides run without checking Capturado and do not clear 51. A nonzero Cap
                ' on 51A can therefore leave both 51 and 51A set.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            ' The message includes the worker's Clave.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
