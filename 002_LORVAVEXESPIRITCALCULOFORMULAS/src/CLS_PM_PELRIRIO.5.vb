' Payroll formula routines that read and write entries of the concept collection passed in, keyed
' by concept code, using the worker, the period, month-to-date accumulations in mANUALES and
' parameters in gPARAMS02. The routines pass results to each other through that shared collection,
' so call order matters: p_45_ValesDespensa adds its taxable part to "PSGR", which d_51_ISPT_ then
' reads for its tax base. d_53_VALES_DESPENSA_ either copies "45" or overwrites it.
' d_51D_AjusteAnualIspt moves a captured "51D" amount into "890Z" or "590Z" and clears the capture
' flag, so routines that run later no longer see it. In most routines, a concept flagged Capturado
' takes Cap1 in place of the computed Total. Each routine catches its own errors and shows them in
' a message box, and any totals already written stay in place.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Gets the "45" amount in one of two ways: from the captured Cap1, or from the gPARAMS02 pair
    ''' that matches the worker's category, as a percentage of the "01"+"02" totals or as a monthly
    ''' amount prorated by days. It then limits the exempt share to the exempt room left in the
    ''' month. Results are written only when the amount is positive, so a zero result leaves "45",
    ''' "49" and "PSGR" as they were.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim t As CLS_TRABAJADORc

        Try

            With mPERIODO
                t = mTRABAJADOR
                With mCONCEPTOS

                    Dim diassueldo As Double = 0
                    ' Paid days for prorating the monthly amount, built from this period's day
                    ' concepts.
                    diassueldo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total +
                                     .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                    ' Subtracting the difference removes DAUS and adds DIASO back: with DAUS 2 and
                    ' DIASO 1, the days drop by a net 1.
                    diassueldo -= .Item("DAUS").Total - .Item("DIASO").Total
                    ' A hire date inside the period replaces the whole sum, absences included,
                    ' with an inclusive day count: hired on the 10th, period ending the 15th,
                    ' gives 6 days.
                    If t.FechaIngreso >= mPERIODO.FechaInicial And t.FechaIngreso <= mPERIODO.FechaFinal Then
                        diassueldo = DateDiff(DateInterval.Day, t.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If

                    ' Month length comes from the period's start date, so a period that crosses
                    ' into the next month uses the first month's length.
                    Dim diasmes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    Dim mSalMinExento As Double
                    Dim mSalMinGravado As Double
                    Dim mExentoMensual As Double
                    Dim mTopado As Double
                    Dim mImporte As Double
                    Dim mExento As Double
                    Dim mTotPercepNomina As Double
                    'si el concepto de aplica uma se utiliza la uma  de lo contratio el salario minimo
                    mTopado = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    'si esta configura el exento uma se utiliza la uma de lo contratio el salario minimo
                    mSalMinExento = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' Cap on the computed amount, scaled by worked days. With mTopado 100, a
                    ' 30-day month and 15 days in the sum: 100*30.4 = 3040, divided by 30 and
                    ' multiplied by 15 gives 1520.
                    mExentoMensual = mTopado * 30.4
                    mExentoMensual = (mExentoMensual / diasmes) * (.Item("DNOM").Total + .Item("DVAC").Total +
                                    .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total + .Item("DVAA").Total + .Item("SEPVA").Total)

                    mSalMinGravado = mSalMinExento * 30
                    mSalMinGravado = mSalMinGravado - mANUALES.Item("EX49").AcumuladoMensual    ''{ se utliza AcumuladoMensual porque no hay que considerar el mes actual}
                    mSalMinGravado = IIf(mSalMinGravado <= 0, 0, mSalMinGravado)

                    mImporte = 0
                    mTotPercepNomina = .Item("01").Total + .Item("02").Total
                    ' A captured amount is taken as is and is not capped by mExentoMensual; only
                    ' its exempt share is limited.
                    If .Item("45").Capturado Then
                        mImporte = .Item("45").Cap1
                        mExento = IIf(mImporte > mSalMinGravado, mSalMinGravado, mImporte)
                    Else
                        ' Category "C" uses the Cp/Cc pair and every other category uses Sp/Sc.
                        ' Exactly one value of the pair must be positive; if both or neither are,
                        ' mImporte stays 0 and nothing is written.
                        If t.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                ' The parameter is used as a multiplying factor: 0.1 on a base of
                                ' 5000 gives 500.
                                mImporte = mTotPercepNomina * gPARAMS02.ValesDespensaCp
                            ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                ' A monthly amount prorated by paid days: 900/30*15 = 450.
                                mImporte = (gPARAMS02.ValesDespensaCc / diasmes) * diassueldo
                            End If
                        Else
                            If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                mImporte = mTotPercepNomina * gPARAMS02.ValesDespensaSp
                            ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                mImporte = (gPARAMS02.ValesDespensaSc / diasmes) * diassueldo
                            End If
                        End If

                        If mImporte > mExentoMensual Then mImporte = mExentoMensual
                        mExento = IIf(mImporte > mSalMinGravado, mSalMinGravado, mImporte)
                    End If

                    ' The += on PSGR adds rather than assigns, so each call adds the taxable part
                    ' again to whatever PSGR already holds.
                    If mImporte > 0 Then
                        .Item("45").Total = mImporte
                        .Item("49").Total = mExento
                        .Item("45").Exento = mExento
                        .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "45P" is made fully taxable. Otherwise the amount is the monthly salary minus the
    ''' "01" total, with the exempt share capped at mExentoMensual and the rest taxable.
    ''' </summary>
    Public Function p_45P_Prevision_Social(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim t As CLS_TRABAJADORc

        Try

            With mPERIODO
                t = mTRABAJADOR
                With mCONCEPTOS


                    Dim mTopadoDiario As Double = IIf(.Item("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With UMA_Diario 100 the cap is 100*30*15 = 45000.
                    Dim mExentoMensual As Double = gPARAMS02.UMA_Diario * 30 * 15

                    If .Item("45P").Capturado Then
                        .Item("45P").Total = .Item("45P").Cap1
                        .Item("45P").Exento = 0
                        .Item("45P").Gravado = .Item("45P").Total
                    Else
                        ' If "01" or the monthly salary is not positive, "45P" keeps whatever it
                        ' held before.
                        If .Item("01").Total > 0 And t.SueldoMensual > 0 Then
                            ' This can be negative when "01" exceeds the monthly salary: a Total
                            ' of -200 gives Exento -200 and Gravado 0.
                            .Item("45P").Total = t.SueldoMensual - .Item("01").Total
                            .Item("45P").Exento = IIf(.Item("45P").Total > mExentoMensual, mExentoMensual, .Item("45P").Total)
                            .Item("45P").Gravado = .Item("45P").Total - .Item("45P").Exento
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45P_Prevision_Social (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture the existing Total stays; in every case the whole amount is set as
    ''' taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("46").Capturado Then .Item("46").Total = .Item("46").Cap1
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Changes the Total only when "890Z" is captured; otherwise the concept is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes the Total only when "590Z" is captured; otherwise the concept is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "46": a capture replaces the Total, and the whole amount becomes taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture writes Cap1 into both "53" and "45", replacing the "45" Total from
    ''' p_45_ValesDespensa without touching "49" or "PSGR". Without a capture, "53" mirrors whatever
    ''' "45" holds when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax "IMP1" from table 113 and credit "CRED" from table 115's fixed quota, then puts
    ''' the net into "51" when positive or "51A" when negative. At month end (IsMesFin) it works on
    ''' month-accumulated amounts and subtracts what was already withheld. Otherwise it scales the
    ''' period's base up to mDiasBase days and scales the result back down.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim t As CLS_TRABAJADORc
        Dim mTABLA As CLS_TABLAS_IMPUESTOS

        Try

            t = mTRABAJADOR
            With mCONCEPTOS

                Dim mIIC As Double
                Dim mISR As Double
                Dim mLI, mCF, mP, mSE, mBG, mGSE, mCS As Double


                '{------------------------------------------ Concentrado INICIA}
                Dim mAjustePTU As Double

                Dim mDiasBase As Double = gPARAMS02.DiasProyecta
                Dim mDiasSueldoMA As Double
                Dim mTDS_ASD, mTDS_MA, mTDS_ASDMA As Double

                ' Paid days of this period, used to scale the base and the results.
                mDiasSueldoMA = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total +
                                .Item("DVAC").Total + .Item("DIASC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                mDiasSueldoMA = mDiasSueldoMA - .Item("DAUS").Total

                mTDS_MA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual +
                          mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual

                mTDS_MA = mTDS_MA - mANUALES.Item("DAUS").AcumuladoMensual

                mTDS_ASDMA = mDiasSueldoMA + mTDS_MA


                'Finiquito o Liquidacion
                If .Item("PGR1").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        ' The month-end base is current plus accumulated "PGR1" and "PSGR".
                        mBG = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                    ElseIf mDiasSueldoMA <> 0 Then
                        ' Per-day projection: (4000+500)/15*30.4 = 9120. When paid days are 0
                        ' outside month end, mBG stays 0.
                        mBG = (.Item("PGR1").Total + .Item("PSGR").Total) / mDiasSueldoMA * mDiasBase
                    End If
                    ' This runs after the base is built, so a captured "PGR1" replaces both the
                    ' Total and the base without projection.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBG = .Item("PGR1").Total
                    End If
                    mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBG)
                    Dim mTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBG)
                    Dim mTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBG)


                    'Finiquito o Liquidacion
                    mLI = mTABLA.LimiteInferior
                    mCF = mTABLA.CuotaFija
                    mP = mTABLA.Excedente / 100
                    ' Table formula: with base 9120, LimiteInferior 8000, Excedente 20 and
                    ' CuotaFija 600, (1120*0.2)+600 = 824.
                    mSE = (mBG - mLI) * mP + mCF
                    ' Outside month end the 824 above becomes 824/30.4*15 ≈ 406.58.
                    If mPERIODO.IsMesFin Then
                        mSE = mSE - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        mSE = mSE / mDiasBase * mDiasSueldoMA
                    End If
                    .Item("IMP1").Total = mSE
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1
                    .Item("SUBS").Total = 0


                    mCF = mTABLA115.CuotaFija


                    mCS = mCF
                    ' At month end the credit already granted is removed, then the rest is
                    ' prorated by paid days over the period's days.
                    If mPERIODO.IsMesFin Then
                        mCS = mCS - mANUALES.Item("CRED").AcumuladoMensual
                        mCS = mCS / mPERIODO.Dias * mDiasSueldoMA
                    Else
                        mCS = mCS / mDiasBase * mDiasSueldoMA
                    End If
                    .Item("CRED").Total = mCS
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' If the net is exactly 0, "51" and "51A" keep their previous values.
                mISR = .Item("IMP1").Total - .Item("CRED").Total
                If mISR > 0 Then
                    .Item("51").Total = mISR
                    .Item("51A").Total = 0
                ElseIf mISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR
                End If

                Dim mddmIsr As Double = 0
                Dim mDiasMesERI As Integer = 0
                ' Month-end pass with positive "PERC": mddmIsr counts the month's paid days,
                ' current plus accumulated, minus absences and the absolute value of incapacity
                ' days.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    mDiasMesERI = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    mddmIsr = 0
                    mddmIsr = mddmIsr + .Item("DVIG").Total + .Item("SEPD").Total +
                              .Item("DPEND").Total + .Item("DVAC").Total
                    mddmIsr = mddmIsr - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, (.Item("DINCAP").Total * -1), .Item("DINCAP").Total))
                    mddmIsr = mddmIsr + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual +
                              mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    mddmIsr = mddmIsr - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, (mANUALES.Item("DINCAP").AcumuladoMensual * -1), mANUALES.Item("DINCAP").AcumuladoMensual))

                    ' A negative "IMP1" is refunded in "800" as a positive amount, and "51A"
                    ' becomes the credit prorated by mddmIsr: CRED 300, a 30-day month and 28 days
                    ' give -280.
                    If t.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = ((.Item("CRED").Total / mDiasMesERI) * mddmIsr) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not t.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captures are checked "51" first and "51A" second, so if both are captured "51A"
                ' wins and "51" is 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects this sequence's "PGR1" over the sequences left in the month and adds the
    ''' accumulated amount. It takes the month's tax and credit from the tables, minus what was
    ''' already withheld, and spreads both evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim t As CLS_TRABAJADORc
        Dim mTABLA As CLS_TABLAS_IMPUESTOS

        Try

            t = mTRABAJADOR
            With mCONCEPTOS

                Dim mIIC As Double
                Dim mISR As Double
                Dim mLI, mCF, mP, mSE, mBG, mGSE, mCS As Double


                Dim mSecsRestantes As Integer
                ' With 4 sequences and the current one being 2, 3 remain. Zero or fewer is clamped
                ' to 1 so the divisions below stay valid.
                mSecsRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If mSecsRestantes <= 0 Then          ''Para Finiquitos
                    mSecsRestantes = 1
                End If

                ' A captured "PGR1" is used directly as the monthly base, with no projection.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBG = .Item("PGR1").Total
                Else
                    ' 2000*3 + 1800 accumulated = 7800 projected monthly base.
                    mBG = (.Item("PGR1").Total * mSecsRestantes) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                If .Item("PGR1").Total > 0 Then

                    mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBG)
                    Dim mTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBG)
                    Dim mTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBG)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLI = mTABLA.LimiteInferior
                        mCF = mTABLA.CuotaFija
                        mP = mTABLA.Excedente / 100
                        mSE = (mBG - mLI) * mP + mCF
                        .Item("IMP1").Total = mSE - mANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCS = mTABLA115.CuotaFija
                        .Item("CRED").Total = mCS - mANUALES.Item("CRED").AcumuladoMensual
                    End If


                    'Se proyecta el ISR dividiendolo entre las secuencias por restar

                    .Item("IMP1").Total = .Item("IMP1").Total / mSecsRestantes
                    ' The division also applies to captured "IMP1" and "CRED" values: IMP1 900
                    ' over 3 sequences becomes 300.
                    .Item("CRED").Total = .Item("CRED").Total / mSecsRestantes

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0

                End If

                ' Same net split as d_51_ISPT_; a net of 0 leaves "51" and "51A" unchanged.
                mISR = .Item("IMP1").Total - .Item("CRED").Total
                If mISR > 0 Then
                    .Item("51").Total = mISR
                    .Item("51A").Total = 0
                ElseIf mISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands every argument, Operacion included, to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and
    ''' only reports its errors.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands off to MOD_FUNCIONES.CalculaISRNominaSegunTabla without mANUALES and only reports its
    ''' errors.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture replaces the Total; both Exento and Gravado are set to 0 whether or not it was
    ''' captured.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0 : .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as "51C": a capture sets the Total, and Exento and Gravado are zeroed.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0 : .Item("51D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concepts "30", "21" and "29" whose Reglamento is 86, the amount is spread over a 30-day
    ''' month as cv/365*30. The routine finds the table-113 tax rise this causes over the
    ''' salary-only tax, turns it into a rate per unit, and applies that rate to the whole amount.
    ''' Example: cv 3650 gives aum 300; a tax rise of 60 gives a rate of 0.2 and a tax of 730. The
    ''' three taxes add up to "51B".
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCs As CLS_COLLECTION_CONCEPTOS
        Dim msdSinVac As Double, cv As Double, aum As Double, sdConVac As Double, isr2 As Double, isr As Double, deltaIsr As Double, mTs As Double
        Dim impVac As Double, impPart As Double, impDes As Double, ndias As Integer
        Dim CalculoSinDescanso As CLS_IMPUESTOS = New CLS_IMPUESTOS, CalculoSinVacaciones As CLS_IMPUESTOS = New CLS_IMPUESTOS,
            CalculoConVacaciones As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            mCs = mCONCEPTOS
            ndias = 30
            msdSinVac = mTRABAJADOR.SueldoDiario * ndias

            ' Baseline tax on 30 days of daily salary, computed once and shared by all three
            ' concepts.
            CalculoSinDescanso.CalculoReglamento113SinSubsEmp_(msdSinVac)

            'PAgO DE VACACIONES
            If mCs.Item("30").Reglamento = 86 Then         'Reglamento 86
                ' A captured "51B" supplies the vacation part directly, and at the total step it
                ' also replaces the whole sum.
                If mCs.Item("51B").Capturado Then
                    impVac = mCs.Item("51B").Cap1
                Else
                    cv = mCs.Item("30").Total - mCs.Item("EX30").Total
                    aum = cv / 365 * ndias
                    sdConVac = msdSinVac + aum
                    CalculoSinVacaciones.CalculoReglamento113SinSubsEmp_(sdConVac)

                    deltaIsr = CalculoSinVacaciones.ISPT - CalculoSinDescanso.ISPT
                    If aum <> 0 Then
                        mTs = deltaIsr / aum
                        impVac = cv * mTs
                    Else
                        impVac = 0
                    End If
                    'Liquidaciones
                    If (mCs.Item("890Z").Capturado Or mCs.Item("590Z").Capturado) And (mCs.Item("890Z").Cap1 <> 0 Or mCs.Item("590Z").Cap1 <> 0) Then
                        impVac = 0
                    End If
                End If
            Else
                impVac = 0
            End If

            'AGUINALDOS
            If mCs.Item("21").Reglamento = 86 Then         'Reglamento 86
                ' Only the taxable part of "21" counts, its exempt "EX21" having been subtracted.
                cv = mCs.Item("21").Total - mCs.Item("EX21").Total
                aum = cv / 365 * ndias
                sdConVac = msdSinVac + aum
                CalculoConVacaciones.CalculoReglamento113SinSubsEmp_(sdConVac)

                deltaIsr = CalculoConVacaciones.ISPT - CalculoSinDescanso.ISPT
                If aum <> 0 Then
                    mTs = deltaIsr / aum
                    impPart = cv * mTs
                Else
                    impPart = 0
                End If
            Else
                impPart = 0
            End If

            'PRIMA DOMNINICAL
            If mCs.Item("29").Reglamento = 86 Then         'Reglamento 86
                ' Unlike the two concepts above, "29" uses its whole Total with no exempt part
                ' removed.
                cv = mCs.Item("29").Total
                aum = cv / 365 * ndias
                sdConVac = msdSinVac + aum
                ' Reusing this object is harmless because impPart was already taken from its
                ' earlier ISPT.
                CalculoConVacaciones.CalculoReglamento113SinSubsEmp_(sdConVac)

                deltaIsr = CalculoConVacaciones.ISPT - CalculoSinDescanso.ISPT
                If aum <> 0 Then
                    mTs = deltaIsr / aum
                    impDes = cv * mTs
                Else
                    impDes = 0
                End If
            Else
                impDes = 0
            End If

            'TOTAL
            If mCs.Item("51B").Capturado Then
                mCs.Item("51B").Total = mCs.Item("51B").Cap1
            Else
                mCs.Item("51B").Total = impVac + impPart + impDes
                ' A negative sum is clamped to 0.
                If mCs.Item("51B").Total < 0 Then mCs.Item("51B").Total = 0
            End If

            'Limpiar otras formulas
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCs.Item("51A").Total = 0
                mCs.Item("51").Total = 0
                mCs.Item("IMP1").Total = 0
                mCs.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured "51D" into a deduction or perception: a negative Cap1 of -250 puts 250 in
    ''' "890Z", and a positive one goes to "590Z". It then resets every field of "51D" and clears
    ''' Capturado, even when Cap1 is 0, so later routines treat it as not captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function
End Class
