' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by string codes. A second collection supplies amounts accumulated
' earlier in the month through AcumuladoMensual. Most routines follow one rule: when a concept is
' flagged Capturado, its Cap1 value replaces the computed total. Call order matters because
' routines read totals that others write, such as PSGR, 45, PGR1, IMP1, CRED and 890Z. Rates and
' limits come from the shared gPARAMS02 object and the tax table lookups. An exception is shown in
' a message box, and anything written before it stays in the collection.
Imports System.Data.SqlClient
Imports MinetraLogic
Imports MINETRA_CORE
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the grocery voucher amount (concept 45) and its exempt part (49 and 45.Exento). It
    ''' then adds the taxable remainder to PSGR, which d_51_ISPT_ later reads as part of the taxable
    ''' base. A captured 45 is capped only by the exempt limit. A computed value is capped by both
    ''' the day-based ceiling and the exempt limit.
    ''' </summary>
    Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim mDIASCORRIDOS As Double
                            mDIASCORRIDOS = mCONCEPTOS("DVIG").Total +
                                            mCONCEPTOS("DVAC").Total +
                                            mCONCEPTOS("SEPD").Total +
                                            mCONCEPTOS("DPEND").Total +
                                            mCONCEPTOS("DVAA").Total +
                                            mCONCEPTOS("SEPVA").Total

                            ' Subtracting the difference DAUS minus DIASO removes the DAUS days
                            ' and adds the DIASO days back. For example, 15 days with DAUS 2 and
                            ' DIASO 1 gives 15 - (2 - 1) = 14.
                            mDIASCORRIDOS -= mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                            ''Proporcional
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                ' A worker hired inside the period gets the inclusive day count
                                ' from hire date to period end instead of the sum above. For
                                ' example, a hire on day 10 of a period ending on day 15 gives 5 +
                                ' 1 = 6 days.
                                mDIASCORRIDOS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If
                            Dim mVEL, mVALES_D_SIND, mDIAS_MES, mVALES_EXE, mSALDOFIXVariable, mMONTOEXCREDENCIAI, mSUELDO_BASE As Double

                            ' Calendar days of the month in which the period starts, such as 28 to
                            ' 31. It is the divisor for both the ceiling and the fixed-amount
                            ' proration.
                            mDIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' Base for the day-based ceiling. It picks the UMA daily value only
                            ' when AplicaUma is the text "SI".
                            Dim mSalMinVal As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' Base for the exempt limit. It is chosen by the Exento_UMA boolean,
                            ' so it can differ from mSalMinVal when the two flags disagree.
                            mSALDOFIXVariable = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' Monthly ceiling of 30.4 days of the base, prorated to the days
                            ' covered. For example, 100 * 30.4 = 3040; in a 31-day month with 15
                            ' days this gives 3040 / 31 * 15 ≈ 1470.97.
                            mVALES_D_SIND = mSalMinVal * 30.4
                            mVALES_D_SIND = (mVALES_D_SIND / mDIAS_MES) * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total)

                            ' Monthly exempt limit of 30 days of the base, minus what EX49 already
                            ' accumulated this month. For example, 100 * 30 - 1200 = 1800. The
                            ' next line floors it at zero so an exhausted limit gives no exemption
                            ' instead of a negative one.
                            mMONTOEXCREDENCIAI = mSALDOFIXVariable * 30
                            mMONTOEXCREDENCIAI -= mANUALES("EX49").AcumuladoMensual
                            mMONTOEXCREDENCIAI = IIf(mMONTOEXCREDENCIAI <= 0, 0, mMONTOEXCREDENCIAI)

                            mVEL = 0
                            ' Base for percentage-type vouchers: the sum of concepts 01 and 02.
                            mSUELDO_BASE = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                            ' A captured amount is taken as given. Only the split between exempt
                            ' and taxable is limited.
                            If mCONCEPTOS("45").Capturado Then
                                mVEL = mCONCEPTOS("45").Cap1
                                If mVEL > mMONTOEXCREDENCIAI Then
                                    mVALES_EXE = mMONTOEXCREDENCIAI
                                Else
                                    mVALES_EXE = mVEL
                                End If
                            Else
                                ' Category "C" (after trimming) uses the Cp/Cc parameters; every
                                ' other category uses Sp/Sc.
                                If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                        mVEL = mSUELDO_BASE * gPARAMS02.ValesDespensaCp
                                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                        ' Fixed monthly amount prorated by days. For example, 3000
                                        ' / 30 * 15 = 1500.
                                        mVEL = gPARAMS02.ValesDespensaCc / mDIAS_MES * mDIASCORRIDOS
                                    End If
                                Else
                                    ' Same percentage-or-fixed choice as above, using the
                                    ' parameters for workers outside category "C".
                                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                        mVEL = mSUELDO_BASE * gPARAMS02.ValesDespensaSp
                                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                        mVEL = gPARAMS02.ValesDespensaSc / mDIAS_MES * mDIASCORRIDOS
                                    End If
                                End If

                                ' The ceiling applies only to computed amounts. Captured ones skip
                                ' it.
                                If mVEL > mVALES_D_SIND Then mVEL = mVALES_D_SIND

                                ' The exempt part is the smaller of the voucher and the remaining
                                ' monthly limit. For example, a 2000 voucher with 1800 of limit
                                ' left gives 1800 exempt and 200 taxable.
                                If mVEL > mMONTOEXCREDENCIAI Then
                                    mVALES_EXE = mMONTOEXCREDENCIAI
                                Else
                                    mVALES_EXE = mVEL
                                End If
                            End If

                            ' With no positive voucher, the previous totals of 45, 49 and PSGR are
                            ' left as they were.
                            If mVEL > 0 Then
                                mCONCEPTOS("45").Total = mVEL
                                mCONCEPTOS("49").Total = mVALES_EXE
                                mCONCEPTOS("45").Exento = mVALES_EXE
                                ' PSGR is incremented, not assigned, so each call adds the taxable
                                ' part again. Using the example above, PSGR grows by 200.
                                mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento
                            End If

                        End With 'mANUALES
                    End With 'mCONCEPTOS
                End With 'mTRABAJADOR
            End With 'mPERIODO
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45P either from its captured value, all taxable, or as half the monthly salary
    ''' minus concept 01. The exempt part of the computed amount is limited to a fixed multiple of
    ''' the UMA.
    ''' </summary>
    Function p_45P_Prevision_Social(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            Dim mSALDOFIXVariable As Double
                            mSALDOFIXVariable = IIf(mCONCEPTOS("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Exempt limit of 15 months of 30 UMA days. For example, 100 * 30 * 15
                            ' = 45000.
                            Dim mMONTOEXCREDENCIAI = gPARAMS02.UMA_Diario * 30 * 15

                            If mCONCEPTOS("45P").Capturado = True Then
                                mCONCEPTOS("45P").Total = mCONCEPTOS("45P").Cap1
                                mCONCEPTOS("45P").Exento = 0
                                mCONCEPTOS("45P").Gravado = mCONCEPTOS("45P").Total
                            Else

                                ' Without a positive concept 01 and a positive monthly salary, an
                                ' uncaptured 45P keeps its previous values.
                                If mCONCEPTOS("01").Total > 0 And mTRABAJADOR.SueldoMensual > 0 Then
                                    ' For example, a monthly salary of 20000 with concept 01 at
                                    ' 8000 gives 20000 / 2 - 8000 = 2000. A concept 01 above half
                                    ' the salary makes this negative.
                                    mCONCEPTOS("45P").Total = (mTRABAJADOR.SueldoMensual / 2) - mCONCEPTOS("01").Total
                                    If mCONCEPTOS("45P").Total > mMONTOEXCREDENCIAI Then
                                        mCONCEPTOS("45P").Exento = mMONTOEXCREDENCIAI
                                    Else
                                        mCONCEPTOS("45P").Exento = mCONCEPTOS("45P").Total
                                    End If
                                End If
                            End If
                        End With 'ANUAL
                    End With 'CONCEPTO
                End With 'TRABAJADOR
            End With 'periodo
        Catch ex As Exception
            MessageBox.Show("p_45P_Prevision_Social (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 is fully taxable: Exento is forced to 0, so Gravado always equals Total, whether
    ''' Total was captured here or set earlier.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS("46").Capturado Then
                        mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap1
                    End If

                    mCONCEPTOS("46").Exento = 0

                    mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total - mCONCEPTOS("46").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces the 890Z total only when captured. Otherwise the total already in the collection is
    ''' kept, including one written by d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If mCONCEPTOS("890Z").Capturado Then
                        mCONCEPTOS("890Z").Total = mCONCEPTOS("890Z").Cap1
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture override as p_890Z_AJUSTE_, applied to concept 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("590Z").Capturado Then mCONCEPTOS("590Z").Total = mCONCEPTOS("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 is fully taxable. It takes its captured value when present, and Gravado is
    ''' rebuilt from Total with zero exemption.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Mirrors the voucher amount into concept 53. A captured 53 also overwrites the total of 45.
    ''' An uncaptured 53 copies 45, so it needs p_45_ValesDespensa to have run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS("53").Capturado Then
                            mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                            mCONCEPTOS("45").Total = mCONCEPTOS("53").Cap1
                        Else
                            mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the period's income tax (IMP1), employment credit (CRED) and the net result, split
    ''' into 51 (tax to withhold) and 51A (negative net). Outside month end it projects the month's
    ''' income to mDiasProyecta days, taxes that, and scales back to the days covered. At month end
    ''' it taxes the actual monthly total. Because the innermost With block is mANUALES, every
    ''' .Item(...) read here comes from the accumulated collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim mDiasProyecta As Double
                            mDiasProyecta = gPARAMS02.DiasProyecta

                            Dim mDiasProyectados, mDias_Act, mDias_Ant, mDias_Base, mISR, mIMPUESTO, mISRVigente, mCreditoVigente As Double
                            ' Days in the current period: seven day-count concepts minus the DAUS
                            ' days.
                            mDias_Act = mCONCEPTOS("DVIG").Total + _
                                                            mCONCEPTOS("SEPD").Total + _
                                                            mCONCEPTOS("DPEND").Total + _
                                                            mCONCEPTOS("DVAC").Total + _
                                                            mCONCEPTOS("DIASC").Total + _
                                                            mCONCEPTOS("DVAA").Total + _
                                                            mCONCEPTOS("SEPVA").Total
                            mDias_Act -= mCONCEPTOS("DAUS").Total

                            ' Same day counts as accumulated earlier in the month, read from
                            ' mANUALES through the With block.
                            mDias_Ant = .Item("DVIG").AcumuladoMensual + _
                                        .Item("SEPD").AcumuladoMensual + _
                                        .Item("DPEND").AcumuladoMensual + _
                                        .Item("DVAC").AcumuladoMensual + _
                                        .Item("DIASC").AcumuladoMensual + _
                                        .Item("DVAA").AcumuladoMensual + _
                                        .Item("SEPVA").AcumuladoMensual

                            mDias_Ant -= .Item("DAUS").AcumuladoMensual
                            ' Days covered so far this month, used to project and to prorate tax
                            ' and credit.
                            mDias_Base = mDias_Act + mDias_Ant

                            Dim mISPT As Double = 0
                            Dim mLI As Double = 0
                            Dim mCS As Double = 0
                            Dim mPorcentaje As Double = 0

                            ' Only a positive PGR1 triggers the calculation. Otherwise IMP1, SUBS
                            ' and CRED are zeroed in the Else branch.
                            If mCONCEPTOS("PGR1").Total > 0 Then

                                If mPERIODO.IsMesFin Then
                                    ' At month end the real monthly taxable income is used
                                    ' unscaled: PGR1 and PSGR for this period plus what each
                                    ' accumulated before.
                                    mISR = .Item("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total
                                Else
                                    ' Scales the month's taxable income so far up to mDiasProyecta
                                    ' days. Example: 5000 over a base of 15 days with 30.4
                                    ' projected days gives 10133.33. Both the divisor and the
                                    ' numerator include what was accumulated earlier in the
                                    ' month. A zero mDias_Base gives an
                                    ' infinite Double, not an exception.
                                    mISR = (.Item("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total) / mDias_Base * mDiasProyecta
                                End If

                                ' A captured PGR1 becomes the whole tax base, without the
                                ' accumulated amounts and without projection.
                                If mCONCEPTOS("PGR1").Capturado Then
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                                    mISR = mCONCEPTOS("PGR1").Total
                                End If

                                ' Each table is looked up by the same base. The tax uses the 113
                                ' table and the credit uses the fixed amount of the 115 table.
                                Dim mTabla_ISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISR)
                                Dim mTabla_SubsidioTrab As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISR)
                                Dim mTablaIMSS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISR)   'La misma Tabla que el IMSS. 

                                mLI = mTabla_ISPT.LimiteInferior
                                mCS = mTabla_ISPT.CuotaFija
                                mPorcentaje = (mTabla_ISPT.Excedente / 100)

                                ' Tax for the bracket: the excess over the lower limit times the
                                ' rate, plus the fixed fee. For example, base 10000, lower limit
                                ' 8000, 10% rate and fee 500 give 2000 * 0.1 + 500 = 700.
                                mISPT = (((mISR - mLI) * mPorcentaje) + mCS)

                                If mPERIODO.IsMesFin Then
                                    mISPT = mISPT - .Item("IMP1").AcumuladoMensual
                                Else
                                    ' Scales the projected monthly tax back to the days covered,
                                    ' then subtracts what was already withheld. For example, 700 /
                                    ' 30.4 * 15 ≈ 345.39, minus the accumulated IMP1.
                                    mISPT = mISPT / mDiasProyecta * mDias_Base - .Item("IMP1").AcumuladoMensual
                                End If

                                mCONCEPTOS("IMP1").Total = mISPT
                                If mCONCEPTOS("IMP1").Capturado Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                                mCONCEPTOS("SUBS").Total = 0

                                ' The credit is the fixed amount of the 115 table row for the same
                                ' base.
                                mCreditoVigente = mTablaIMSS.CuotaFija
                                If mPERIODO.IsMesFin Then
                                    mCreditoVigente = mCreditoVigente - .Item("CRED").AcumuladoMensual
                                    ' At month end the remaining credit is prorated by the
                                    ' period's day count. A zero mPERIODO.Dias gives an infinite
                                    ' or NaN Double, not an exception.
                                    mCreditoVigente = (mCreditoVigente / mPERIODO.Dias) * mDias_Base
                                Else
                                    ' Outside month end the credit is handled like the tax: scaled
                                    ' from projected to covered days, minus the credit already
                                    ' granted.
                                    mCreditoVigente = mCreditoVigente / mDiasProyecta * mDias_Base - .Item("CRED").AcumuladoMensual
                                End If

                                mCONCEPTOS("CRED").Total = mCreditoVigente
                                If mCONCEPTOS("CRED").Capturado Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1

                            Else
                                mCONCEPTOS("IMP1").Total = 0
                                mCONCEPTOS("SUBS").Total = 0
                                mCONCEPTOS("CRED").Total = 0
                            End If

                            Dim mISRCausado As Double
                            ' A positive net goes to 51 and a negative net goes to 51A as a
                            ' negative number. An exact zero changes neither, so their previous
                            ' totals remain.
                            mISRCausado = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total

                            If mISRCausado > 0 Then
                                mCONCEPTOS("51").Total = mISRCausado
                                mCONCEPTOS("51A").Total = 0

                            ElseIf mISRCausado < 0 Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = mISRCausado
                            End If

                            'Devolucion ISR
                            If mPERIODO.IsMesFin = True And mCONCEPTOS("PERC").Total > 0 Then
                                ' Month-end handling of a negative IMP1, run only when the period
                                ' has positive PERC. Whether the negative tax is returned depends
                                ' on the worker's Aplica_Dev_ISR flag.
                                Dim mTOTDIAS As Integer

                                mTOTDIAS = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                                Dim mDIAS_TRAB As Double = 0

                                ' This day count uses only four of the day concepts, unlike
                                ' mDias_Act above.
                                mDIAS_TRAB += mCONCEPTOS("DVIG").Total + _
                                              mCONCEPTOS("SEPD").Total + _
                                              mCONCEPTOS("DPEND").Total + _
                                              mCONCEPTOS("DVAC").Total

                                ' DINCAP is taken as an absolute value, so a negative count still
                                ' reduces the days worked.
                                mDIAS_TRAB = mDIAS_TRAB - (mCONCEPTOS("DAUS").Total + IIf(mCONCEPTOS("DINCAP").Total < 0, mCONCEPTOS("DINCAP").Total * -1, mCONCEPTOS("DINCAP").Total))
                                ' Adds the month's accumulated days, read explicitly from
                                ' mANUALES, with the same absolute-value rule for DINCAP.
                                mDIAS_TRAB += mANUALES.Item("DVIG").AcumuladoMensual + _
                                              mANUALES.Item("SEPD").AcumuladoMensual + _
                                              mANUALES.Item("DPEND").AcumuladoMensual + _
                                              mANUALES.Item("DVAC").AcumuladoMensual

                                mDIAS_TRAB = mDIAS_TRAB - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                If mTRABAJADOR.Aplica_Dev_ISR = True And mCONCEPTOS("IMP1").Total < 0 Then 'Devuelve ISR

                                    ' The refund in 800 is the negative tax turned positive. For
                                    ' example, an IMP1 of -120 gives 120.
                                    mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1

                                    mCONCEPTOS("51").Total = 0
                                    ' 51A becomes the credit prorated by days worked over calendar
                                    ' days, as a negative number. For example, CRED 300 with 28 of
                                    ' 31 days gives -(300 / 31 * 28) ≈ -270.97.
                                    mCONCEPTOS("51A").Total = (mCONCEPTOS("CRED").Total / mTOTDIAS * mDIAS_TRAB) * -1

                                    If mCONCEPTOS("PERC").Total <= 0 Then
                                        mCONCEPTOS("IMP1").Total = 0
                                        mCONCEPTOS("CRED").Total = 0
                                        mCONCEPTOS("800").Total = 0

                                    End If

                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And mCONCEPTOS("IMP1").Total < 0 Then
                                    ' Without the refund flag, a negative tax is discarded and all
                                    ' four totals are cleared.
                                    mCONCEPTOS("IMP1").Total = 0
                                    mCONCEPTOS("CRED").Total = 0
                                    mCONCEPTOS("51").Total = 0
                                    mCONCEPTOS("51A").Total = 0

                                End If

                            End If

                            ' Captured values override everything above. If both 51 and 51A are
                            ' captured, 51A wins, because it is applied last and zeroes 51.
                            If mCONCEPTOS("51").Capturado Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                                mCONCEPTOS("51A").Total = 0
                            End If

                            If mCONCEPTOS("51A").Capturado Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                            End If

                        End With 'ANUAL
                    End With 'PERIODO
                End With 'CONCEPTO
            End With 'TRABAJADOR
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the tax across the pay sequences left in the month. It taxes the projected monthly
    ''' base, subtracts what was already withheld, and spreads the rest evenly over the remaining
    ''' sequences. The .Item reads come from mANUALES through the innermost With block.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim mISR, mLI, mCS, mPorcentaje, mIMPUESTO As Double
                            Dim mTablaISPT As CLS_TABLAS_IMPUESTOS
                            Dim mTablaSUBSTRAB As CLS_TABLAS_IMPUESTOS
                            Dim mTablaIMSS As CLS_TABLAS_IMPUESTOS

                            Dim mSECUENCIAS = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If mSECUENCIAS <= 0 Then mSECUENCIAS = 1
                            Dim mBaseGravable As Double

                            If mCONCEPTOS("PGR1").Capturado Then
                                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                                mBaseGravable = mCONCEPTOS("PGR1").Total
                            Else
                                ' Assumes each remaining sequence pays the same as this one. For
                                ' example, 5000 * 3 + 5000 already accumulated gives 20000.
                                mBaseGravable = mCONCEPTOS("PGR1").Total * mSECUENCIAS + .Item("PGR1").AcumuladoMensual

                            End If

                            If mCONCEPTOS("PGR1").Total > 0 Then

                                mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravable)
                                mTablaSUBSTRAB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravable)
                                mTablaIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravable)

                                If mCONCEPTOS("IMP1").Capturado Then
                                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1

                                Else
                                    mLI = mTablaISPT.LimiteInferior
                                    mCS = mTablaISPT.CuotaFija
                                    mPorcentaje = (mTablaISPT.Excedente / 100)

                                    mIMPUESTO = (((mBaseGravable - mLI) * mPorcentaje) + mCS)
                                    mCONCEPTOS("IMP1").Total = mIMPUESTO - .Item("IMP1").AcumuladoMensual
                                End If

                                If mCONCEPTOS("CRED").Capturado Then
                                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                                Else
                                    Dim mCREDITO As Double
                                    mCREDITO = mTablaIMSS.CuotaFija
                                    ' Credit from the 115 table row, minus credit already granted
                                    ' this month.
                                    mCONCEPTOS("CRED").Total = mCREDITO - .Item("CRED").AcumuladoMensual
                                End If

                                ' Spreads the remaining tax and credit evenly. For example, 900
                                ' remaining over 3 sequences gives 300 per period.
                                mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / mSECUENCIAS
                                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / mSECUENCIAS

                            Else
                                mCONCEPTOS("IMP1").Total = 0
                                mCONCEPTOS("CRED").Total = 0
                                mCONCEPTOS("SUBS").Total = 0
                            End If

                            Dim mISRCausado As Double
                            mISRCausado = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total

                            ' Splits the net into 51 or 51A the same way as d_51_ISPT_, with
                            ' captured values applied afterwards and 51A winning if both are
                            ' captured.
                            If mISRCausado > 0 Then
                                mCONCEPTOS("51").Total = mISRCausado
                                mCONCEPTOS("51A").Total = 0

                            ElseIf mISRCausado < 0 Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = mISRCausado
                            End If

                            If mCONCEPTOS("51").Capturado Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                                mCONCEPTOS("51A").Total = 0
                            End If
                            If mCONCEPTOS("51A").Capturado Then
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                                mCONCEPTOS("51").Total = 0
                            End If
                        End With 'ANUAL
                    End With 'PERIODO
                End With 'CONCEPTO
            End With 'TRABAJADOR
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            ' Delegates the whole calculation, passing Operacion through unchanged.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the whole calculation to CalculaISRNominaSegunTabla with the worker,
            ' period and concepts.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 51C only takes its captured value. Both Exento and Gravado are forced to zero.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture rule as 51C, applied to concept 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax on concepts 30, 21 and 29 when each is marked with Reglamento 86, and
    ''' stores the sum in 51B. For each one, it spreads the annual amount over one 30-day month,
    ''' measures how much tax that adds on top of a 30-day salary, and applies the resulting
    ''' effective rate to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSDD, mIMP, mDVIG, mTP, mCuotaAct, mCoeficiente As Double
        Dim mImpTEP, mImpPSGR, mImpCDSI As Double
        Dim mDIAS_TRAB As Integer
        Dim mTP1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mTP2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mTP3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                mDIAS_TRAB = 30
                ' Monthly reference income: 30 days of daily salary. Its tax (mTP1.ISPT) is the
                ' baseline for every difference below.
                mSDD = mTRABAJADOR.SueldoDiario * mDIAS_TRAB
                mTP1.CalculoReglamento113SinSubsEmp_(mSDD)

                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        mImpTEP = .Item("51B").Cap1
                    Else
                        mIMP = .Item("30").Total - .Item("EX30").Total
                        ' Monthly share of the annual taxable amount. For example, 3650 / 365 * 30
                        ' = 300.
                        mDVIG = mIMP / 365 * mDIAS_TRAB
                        mTP = mSDD + mDVIG
                        mTP2.CalculoReglamento113SinSubsEmp_(mTP)
                        mCuotaAct = mTP2.ISPT - mTP1.ISPT
                        If mDVIG <> 0 Then
                            ' Effective rate on the extra income. For example, if adding 300
                            ' raises the tax by 30, the coefficient is 0.1 and the tax on 3650 is
                            ' 365. The zero check avoids a NaN coefficient when the amount is
                            ' zero.
                            mCoeficiente = mCuotaAct / mDVIG
                            mImpTEP = mIMP * mCoeficiente
                        Else
                            mImpTEP = 0
                        End If
                        'Que No lo calculo si capturo sueldos, forzo sueldos netos.
                        If (mCONCEPTOS("890Z").Capturado = True Or mCONCEPTOS("590Z").Capturado = True) And (mCONCEPTOS("890Z").Cap1 <> 0 Or mCONCEPTOS("590Z").Cap1 <> 0) Then
                            mImpTEP = 0
                        End If
                    End If 'Capturado
                Else
                    mImpTEP = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    ' Same method for concept 21, taking its taxable part as the total minus EX21.
                    mIMP = .Item("21").Total - .Item("EX21").Total
                    mDVIG = mIMP / 365 * mDIAS_TRAB
                    mTP = mSDD + mDVIG
                    mTP3.CalculoReglamento113SinSubsEmp_(mTP)
                    mCuotaAct = mTP3.ISPT - mTP1.ISPT
                    If mDVIG <> 0 Then
                        mCoeficiente = mCuotaAct / mDVIG
                        mImpPSGR = mIMP * mCoeficiente
                    Else
                        mImpPSGR = 0
                    End If
                Else
                    mImpPSGR = 0
                End If

                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its full total; no exempt amount is subtracted.
                    mIMP = .Item("29").Total
                    mDVIG = mIMP / 365 * mDIAS_TRAB
                    mTP = mSDD + mDVIG
                    mTP3.CalculoReglamento113SinSubsEmp_(mTP)
                    mCuotaAct = mTP3.ISPT - mTP1.ISPT
                    If mDVIG <> 0 Then
                        mCoeficiente = mCuotaAct / mDVIG
                        mImpCDSI = mIMP * mCoeficiente
                    Else
                        mImpCDSI = 0
                    End If
                Else
                    mImpCDSI = 0
                End If


                ' A captured 51B replaces the whole sum, not only the concept 30 part used
                ' earlier. A negative computed sum is floored at zero.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = mImpTEP + mImpPSGR + mImpCDSI
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' Special periods that are not IsEspecial2 clear the regular tax concepts. This
                ' only holds if the routine runs after the ISR routines that fill those concepts.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If 'Especial

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment in 51D into one of two adjustment concepts. A negative
    ''' Cap1 goes to 890Z as a positive amount; for example, -500 gives 500. A positive Cap1 goes to
    ''' 590Z unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AplicaAjusteAnualIspt As CLS_CONCEPTO = mCONCEPTOS("51D")
            With AplicaAjusteAnualIspt
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clears the captured values and the Capturado flag. A second call then does
                    ' nothing, and routines such as d_51D_ISR_AJUSTE_ANUAL_ see 51D as uncaptured
                    ' with zero totals.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
End Class
