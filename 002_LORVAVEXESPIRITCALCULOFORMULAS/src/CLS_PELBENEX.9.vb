' Computes payroll withholding concepts for one worker by reading and writing Totals in a concept
' collection keyed by concept code. The concepts are tax and credit (IMP1, CRED, SUBS, SUBN),
' their net as withholding or negative balance (51, 51A), adjustments 51B to 51E, IMSS
' contributions (52) and vouchers (53). No function returns a value, so callers read results from
' the concept Totals afterward. Later steps depend on earlier ones: 51 and 51A come from IMP1 and
' CRED, and the 51B step can zero all four, so call order matters. Throughout, captured amounts
' override computed Totals, usually the first nonzero of Cap1, Cap2 and Cap3. Each function
' catches its own errors, shows them in a message box and leaves any Totals already written.
Imports System.Windows.Forms
Imports ConsoftCore.v5
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Spreads a monthly tax projection over the month's payroll sequences. It projects the month's
    ''' taxable income, takes tax and credit from bracket tables, and keeps only the part not
    ''' covered by earlier payrolls of the month. The net goes to 51 when positive or 51A when
    ''' negative. Month-to-date figures for PGR1, day concepts, IMP1, CRED, 51 and 51A come from
    ''' mANUALES; results are written to IMP1, CRED, SUBS, 51 and 51A in mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
        )
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim dblLimInf As Double
            Dim dblCuotaFija As Double
            Dim dblExcedente As Double
            Dim dblSubsid As Double
            Dim dblImpLiq As Double
            Dim dblImpLiq2 As Double
            Dim dblImpLiq3 As Double
            Dim dblImpLiqT1 As Double
            Dim dblImpLiqT2 As Double
            Dim mSECUENCIAS_PENDIENTES As Integer
            Dim mDIASNOMINATOT As Integer
            Dim mDIASNOMINATOA As Integer
            Dim mDiasSeman As Integer
            Dim mDIASPAGO As Integer
            Dim ExcedenteSubsidio As Double
            Dim ExcedenteCredito As Double
            Dim mTablaIsptIPLM As CLS_TABLAS_IMPUESTOS
            Dim mTablaSubsidioIPLM As CLS_TABLAS_IMPUESTOS
            Dim mTablaCreditoIPLM As CLS_TABLAS_IMPUESTOS
            Dim mDiasAcumuladosAcumulados As Integer
            Dim mDiasPendielntesT1 As Integer
            Dim mdblDiasRemanentes As Integer

            ' Counts the current sequence as pending: with 4 sequences in the month and sequence 2
            ' running, (4 - 2) + 1 = 3. A result of zero or less is raised to 1 below.
            mSECUENCIAS_PENDIENTES = (mP.SecuenciasMes - mP.SecuenciaActual) + 1
            ' Days in this payroll are the current DVIG + SEPD + DVAC; the next line adds their
            ' month-to-date accumulations.
            mDIASNOMINATOT = mC.Item("DVIG").Total + mC.Item("SEPD").Total + mC.Item("DVAC").Total
            mDIASNOMINATOA = mDIASNOMINATOT + mA.Item("DVIG").AcumuladoMensual + mA.Item("SEPD").AcumuladoMensual + mA.Item("DVAC").AcumuladoMensual

            ' Month-to-date days alone; zero marks the first payroll of the month and triggers the
            ' proration further down.
            mDiasAcumuladosAcumulados = mA.Item("DVIG").AcumuladoMensual + mA.Item("SEPD").AcumuladoMensual + mA.Item("DVAC").AcumuladoMensual

            If mSECUENCIAS_PENDIENTES <= 0 Then
                mSECUENCIAS_PENDIENTES = 1
            End If
            ' Any category other than SEMANAL is treated as 15 days per sequence.
            mDiasSeman = IIf(mP.Categoria = "SEMANAL", 7, 15)
            ' Days still to be paid after this payroll, used to project salary to month end; at
            ' month end nothing is projected. Example: weekly with 3 pending gives (3 - 1) * 7 =
            ' 14 days.
            mDIASPAGO = IIf(mP.IsMesFin = True, 0, (mSECUENCIAS_PENDIENTES - 1) * mDiasSeman)
            ' The month in days as seen by the sequence count, e.g. 2 sequences of 15 give 30; it
            ' is the divisor for every proration below.
            mDiasPendielntesT1 = mP.SecuenciasMes * mDiasSeman
            ' Projected monthly taxable income is this payroll's PGR1 plus month-to-date PGR1 plus
            ' daily salary for the remaining days. The next line keeps the same sum without the
            ' projected days.
            dblImpLiq = mC.Item("PGR1").Total + mA.Item("PGR1").AcumuladoMensual + (mT.SueldoDiario * mDIASPAGO)
            dblImpLiq2 = mC.Item("PGR1").Total + mA.Item("PGR1").AcumuladoMensual

            Dim Lcolor As Boolean
            Lcolor = False
            ' Without taxable income in this payroll, IMP1, CRED and SUBS are all zeroed in the
            ' Else branch.
            If mC.Item("PGR1").Total > 0 Then
                mTablaIsptIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblImpLiq)
                mTablaSubsidioIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblImpLiq)
                mTablaCreditoIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblImpLiq)

                dblLimInf = mTablaIsptIPLM.LimiteInferior
                dblCuotaFija = mTablaIsptIPLM.CuotaFija
                dblExcedente = mTablaIsptIPLM.Excedente / 100

                ' Bracket tax is the excess over the lower limit times the marginal rate (stored
                ' as a percent, hence / 100), plus the fixed fee. Example: income 10000, limit
                ' 8000, rate 10 and fee 500 give 2000 * 0.10 + 500 = 700.
                dblImpLiq = ((dblImpLiq - dblLimInf) * dblExcedente) + dblCuotaFija
                ' The credit is the fixed amount of the table 115 row matched to the projected
                ' income.
                dblSubsid = mTablaCreditoIPLM.CuotaFija
                Dim DIFER As Double = dblImpLiq - dblSubsid
                Dim DIFER2 As Double = mA.Item("IMP1").AcumuladoMensual - mA.Item("CRED").AcumuladoMensual
                ' Lcolor records whether the projected tax exceeds the credit; the month-end
                ' handling of a negative net depends on it.
                If DIFER > 0 Then
                    Lcolor = True
                End If

                ' Before month end, tax due now is the projected month tax minus the tax on income
                ' actually paid so far, and the credit is likewise the projected credit minus the
                ' credit for actual income. At month end nothing is projected, so the month tax
                ' minus what was already withheld and credited this month is used instead.
                If mP.IsMesFin = False Then
                    mTablaIsptIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblImpLiq2)
                    mTablaSubsidioIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblImpLiq2)
                    mTablaCreditoIPLM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblImpLiq2)
                    dblLimInf = mTablaIsptIPLM.LimiteInferior
                    dblCuotaFija = mTablaIsptIPLM.CuotaFija
                    dblExcedente = mTablaIsptIPLM.Excedente / 100
                    dblImpLiq2 = ((dblImpLiq2 - dblLimInf) * dblExcedente) + dblCuotaFija
                    dblImpLiq3 = dblImpLiq - dblImpLiq2

                    ExcedenteCredito = mTablaCreditoIPLM.CuotaFija


                    ExcedenteSubsidio = dblSubsid - ExcedenteCredito
                Else
                    dblImpLiq3 = dblImpLiq - mA.Item("IMP1").AcumuladoMensual
                    ExcedenteSubsidio = dblSubsid - mA.Item("CRED").AcumuladoMensual
                End If

                ' Computed values are written first; SUBS is cleared on every path of this method.
                mC.Item("IMP1").Total = dblImpLiq3


                mC.Item("CRED").Total = ExcedenteSubsidio

                mC.Item("SUBS").Total = 0

                ' A captured IMP1 takes its first nonzero captured amount; if all three are zero,
                ' the computed value stays.
                If mC.Item("IMP1").Capturado = True Then
                    If mC.Item("IMP1").Cap1 <> 0 Then
                        mC.Item("IMP1").Total = mC.Item("IMP1").Cap1
                    Else
                        If mC.Item("IMP1").Cap2 <> 0 Then
                            mC.Item("IMP1").Total = mC.Item("IMP1").Cap2
                        ElseIf mC.Item("IMP1").Cap3 <> 0 Then
                            mC.Item("IMP1").Total = mC.Item("IMP1").Cap3
                        End If

                    End If
                End If

                ' This override does not test Capturado: any nonzero captured amount replaces the
                ' computed credit.
                If mC.Item("CRED").Cap1 <> 0 Then
                    mC.Item("CRED").Total = mC.Item("CRED").Cap1
                Else
                    If mC.Item("CRED").Cap2 <> 0 Then
                        mC.Item("CRED").Total = mC.Item("CRED").Cap2
                    ElseIf mC.Item("CRED").Cap3 <> 0 Then
                        mC.Item("CRED").Total = mC.Item("CRED").Cap3
                    End If
                End If

            Else
                mC.Item("IMP1").Total = 0
                mC.Item("CRED").Total = 0
                mC.Item("SUBS").Total = 0
            End If

            ' On the first payroll of the month, IMP1 and CRED are scaled from the full month to
            ' the days paid now. Example: IMP1 900, a month of 30 days by sequences and 15 days
            ' paid give 900 / 30 * 15 = 450.
            If mDiasAcumuladosAcumulados = 0 Then
                mC.Item("IMP1").Total = (mC.Item("IMP1").Total / mDiasPendielntesT1) * mDIASNOMINATOT
                mC.Item("CRED").Total = (mC.Item("CRED").Total / mDiasPendielntesT1) * mDIASNOMINATOT
            End If
            ' The net of tax minus credit picks the side: positive goes to 51 with 51A cleared,
            ' negative goes to 51A with 51 cleared. An exactly zero net writes neither.
            Dim DIFER99 As Double = mC.Item("IMP1").Total - mC.Item("CRED").Total
            If DIFER99 > 0 Then

                ' At month end, for payroll types other than 6, the accumulated 51A is subtracted
                ' from a positive net unless both 51 and 51A have month accumulations. Type 6
                ' instead prorates the net by days paid over the month's days.
                If mP.IsMesFin = True Then
                    If mP.TipoNomina.ToString.Trim <> "6" Then
                        If (mA.Item("51").AcumuladoMensual <> 0 And mA.Item("51A").AcumuladoMensual <> 0) Then
                            DIFER99 = DIFER99
                        Else
                            DIFER99 = DIFER99 - mA.Item("51A").AcumuladoMensual
                        End If

                    Else
                        DIFER99 = (DIFER99 / mDiasPendielntesT1) * mDIASNOMINATOT
                    End If

                End If


                mC.Item("51").Total = DIFER99
                mC.Item("51A").Total = 0
            ElseIf DIFER99 < 0 Then
                ' A negative net at month end stays as is when the projected tax exceeded the
                ' credit (Lcolor), apart from the type 6 proration. Otherwise the accumulated 51
                ' is subtracted under the same both-nonzero rule, and type 6 subtracts it before
                ' prorating.
                If mP.IsMesFin = True Then
                    If Lcolor = True Then
                        If mP.TipoNomina.ToString.Trim <> "6" Then
                            DIFER99 = DIFER99
                        Else
                            DIFER99 = (DIFER99 / mDiasPendielntesT1) * mDIASNOMINATOT
                        End If
                    Else
                        If mP.TipoNomina.ToString.Trim <> "6" Then
                            If (mA.Item("51").AcumuladoMensual <> 0 And mA.Item("51A").AcumuladoMensual <> 0) Then
                                DIFER99 = DIFER99
                            Else
                                DIFER99 = DIFER99 - mA.Item("51").AcumuladoMensual
                            End If
                        Else
                            DIFER99 = DIFER99 - mA.Item("51").AcumuladoMensual
                            DIFER99 = (DIFER99 / mDiasPendielntesT1) * mDIASNOMINATOT
                        End If
                    End If
                End If


                mC.Item("51").Total = 0
                mC.Item("51A").Total = DIFER99

            End If


            ' A captured 51 replaces the computed net and clears 51A. The next block does the
            ' reverse, so when both are captured, 51A wins and 51 ends at zero.
            If mC.Item("51").Capturado = True Then
                If mC.Item("51").Cap1 <> 0 Then
                    mC.Item("51").Total = mC.Item("51").Cap1
                Else
                    If mC.Item("51").Cap2 <> 0 Then
                        mC.Item("51").Total = mC.Item("51").Cap2
                    ElseIf mC.Item("51").Cap3 <> 0 Then
                        mC.Item("51").Total = mC.Item("51").Cap3
                    End If
                End If

                mC.Item("51A").Total = 0
            End If

            If mC.Item("51A").Capturado = True Then
                If mC.Item("51A").Cap1 <> 0 Then
                    mC.Item("51A").Total = mC.Item("51A").Cap1
                Else
                    If mC.Item("51A").Cap2 <> 0 Then
                        mC.Item("51A").Total = mC.Item("51A").Cap2
                    ElseIf mC.Item("51A").Cap3 <> 0 Then
                        mC.Item("51A").Total = mC.Item("51A").Cap3
                    End If
                End If
                mC.Item("51").Total = 0
            End If

            ' These final overrides run after the net was derived, so they change only the stored
            ' IMP1 and CRED, not 51 or 51A. They assign Cap1 directly, even when it is zero and
            ' the earlier cascade had chosen Cap2 or Cap3.
            If mC.Item("IMP1").Capturado = True Then
                mC.Item("IMP1").Total = mC.Item("IMP1").Cap1
            End If

            If mC.Item("CRED").Capturado = True Then
                mC.Item("CRED").Total = mC.Item("CRED").Cap1
            End If

        Catch ex As Exception
            ' The message names the worker's key; Totals written before the failure remain.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax, subsidy and credit on a monthly basis from this payroll's taxable income
    ''' alone, brings each back to the days paid, then splits the net into 51 or 51A. Unlike the
    ''' projection method above, it reads no month accumulations.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim dblLimInf As Double
            Dim dblCuotaFija As Double
            Dim dblExcedente As Double
            Dim dblLimInfSubs As Double
            Dim dblCuotaFijaSubs As Double
            Dim dblExcedenteSubs As Double
            Dim dblSubsid As Double
            Dim dblImpLiq As Double
            Dim dblImpLiq2 As Double
            Dim dblImpLiq3 As Double
            Dim dblImpLiqT1 As Double

            Dim mdt As DataTable


            Dim DiasPagoMES As Double = gPARAMS02.DiasProyecta

            ' The fixed 30.4166 replaces the parameter value, so this projection factor does not
            ' follow gPARAMS02.DiasProyecta.
            DiasPagoMES = 30.4166
            Dim DiasPagoMES88 As Double
            ' Days paid in this payroll (DNOM + DPEND), used to bring monthly amounts back to the
            ' payroll.
            DiasPagoMES88 = mC.Item("DNOM").Total + mC.Item("DPEND").Total

            Dim dblDiarioConSubsidio As Double
            ' Monthly equivalent of this payroll's taxable income. Example: PGR1 1500 over 15 days
            ' gives 1500 / 15 * 30.4166 = 3041.66. Any nonzero captured PGR1 replaces the Total
            ' and is rescaled the same way.
            dblDiarioConSubsidio = (mC.Item("PGR1").Total / DiasPagoMES88) * DiasPagoMES

            If mC.Item("PGR1").Cap1 <> 0 Then
                mC.Item("PGR1").Total = mC.Item("PGR1").Cap1
                dblDiarioConSubsidio = (mC.Item("PGR1").Total / DiasPagoMES88) * DiasPagoMES
            Else
                If mC.Item("PGR1").Cap2 <> 0 Then
                    mC.Item("PGR1").Total = mC.Item("PGR1").Cap2
                    dblDiarioConSubsidio = (mC.Item("PGR1").Total / DiasPagoMES88) * DiasPagoMES
                ElseIf mC.Item("PGR1").Cap3 <> 0 Then
                    mC.Item("PGR1").Total = mC.Item("PGR1").Cap3
                    dblDiarioConSubsidio = (mC.Item("PGR1").Total / DiasPagoMES88) * DiasPagoMES
                End If
            End If


            Dim mTablaIsptDiario As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblDiarioConSubsidio)
            Dim mTablaSubsidioDiario As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblDiarioConSubsidio)
            Dim mTablaCreditoDiario As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblDiarioConSubsidio)
            dblLimInf = mTablaIsptDiario.LimiteInferior
            dblCuotaFija = mTablaIsptDiario.CuotaFija
            dblExcedente = mTablaIsptDiario.Excedente / 100
            ' Monthly tax by the bracket formula. The next step converts it back: a monthly tax of
            ' 300 over 30.4166 days, times 15 days paid, gives about 147.95.
            dblImpLiq2 = ((dblDiarioConSubsidio - dblLimInf) * dblExcedente) + dblCuotaFija

            mC.Item("IMP1").Total = (dblImpLiq2 / DiasPagoMES) * DiasPagoMES88
            If mC.Item("IMP1").Capturado = True Then
                If mC.Item("IMP1").Cap1 <> 0 Then
                    mC.Item("IMP1").Total = mC.Item("IMP1").Cap1
                Else
                    If mC.Item("IMP1").Cap2 <> 0 Then
                        mC.Item("IMP1").Total = mC.Item("IMP1").Cap2
                    ElseIf mC.Item("IMP1").Cap3 <> 0 Then
                        mC.Item("IMP1").Total = mC.Item("IMP1").Cap3
                    End If

                End If
            End If

            dblLimInfSubs = mTablaSubsidioDiario.LimiteInferior
            dblCuotaFijaSubs = mTablaSubsidioDiario.CuotaFija
            dblExcedenteSubs = mTablaSubsidioDiario.Excedente / 100
            ' Subsidy is the excess over the subsidy table's lower limit times the tax rate times
            ' the subsidy table's rate, plus that table's fixed amount. The whole amount is scaled
            ' by FactorSubcidio.
            dblSubsid = (((dblDiarioConSubsidio - dblLimInfSubs) * dblExcedente * dblExcedenteSubs + dblCuotaFijaSubs) * gPARAMS02.FactorSubcidio)
            mC.Item("SUBS").Total = (dblSubsid / DiasPagoMES) * DiasPagoMES88
            ' SUBN keeps the part of the same subsidy amount not covered by the factor, prorated
            ' like SUBS; with a factor of 1 it is zero.
            mC.Item("SUBN").Total = ((dblDiarioConSubsidio - dblLimInfSubs) * dblExcedente * dblExcedenteSubs + dblCuotaFijaSubs - dblSubsid) / DiasPagoMES * DiasPagoMES88
            dblCuotaFija = mTablaCreditoDiario.CuotaFija
            ' The credit is table 115's fixed monthly amount prorated to the days paid; any
            ' nonzero captured amount replaces it.
            mC.Item("CRED").Total = dblCuotaFija / DiasPagoMES * DiasPagoMES88
            If mC.Item("CRED").Cap1 <> 0 Then
                mC.Item("CRED").Total = mC.Item("CRED").Cap1
            Else
                If mC.Item("CRED").Cap2 <> 0 Then
                    mC.Item("CRED").Total = mC.Item("CRED").Cap2
                ElseIf mC.Item("CRED").Cap3 <> 0 Then
                    mC.Item("CRED").Total = mC.Item("CRED").Cap3
                End If
            End If
            ' The net here subtracts both subsidy and credit. A net of exactly zero goes to the
            ' 51A branch and writes 0 there.
            Dim DIFER99 As Double = mC.Item("IMP1").Total - (mC.Item("SUBS").Total + mC.Item("CRED").Total)
            If DIFER99 > 0 Then

                mC.Item("51").Total = DIFER99
                mC.Item("51A").Total = 0

            Else

                mC.Item("51").Total = 0
                mC.Item("51A").Total = DIFER99
            End If

            ' A captured 51 overrides its computed Total. The 51A override below does not test
            ' Capturado, and neither override clears the other side.
            If mC.Item("51").Capturado = True Then
                If mC.Item("51").Cap1 <> 0 Then
                    mC.Item("51").Total = mC.Item("51").Cap1
                Else
                    If mC.Item("51").Cap2 <> 0 Then
                        mC.Item("51").Total = mC.Item("51").Cap2
                    ElseIf mC.Item("51").Cap3 <> 0 Then
                        mC.Item("51").Total = mC.Item("51").Cap3
                    End If
                End If
            End If
            If mC.Item("51A").Cap1 <> 0 Then
                mC.Item("51A").Total = mC.Item("51A").Cap1
            Else
                If mC.Item("51A").Cap2 <> 0 Then
                    mC.Item("51A").Total = mC.Item("51A").Cap2
                ElseIf mC.Item("51A").Cap3 <> 0 Then
                    mC.Item("51A").Total = mC.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes extra tax on concept 30 and concept 21 amounts flagged Reglamento 86 by spreading
    ''' them over the year. The taxable part becomes a monthly add-on, and the tax that add-on
    ''' causes gives a rate. That rate is applied to the whole taxable amount, and the result goes
    ''' to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Ajuste determinado Art. 86 RISR 
        Dim mISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mISPTX As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mISPT21x As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SueldoDiario As Double
            Dim IngresoAcumulado As Double
            Dim IngresoGravadoAdicional As Double
            Dim SueldoDiarioNuevo As Double
            Dim IsptNuevo As Double
            Dim IsptPorPago As Double
            Dim IngresoAcumulado21 As Double
            Dim IngresoGravadoAdicional21 As Double
            Dim IsptPorPago21 As Double
            Dim DiasPagoMES As Double = gPARAMS02.DiasProyecta


            ' Monthly base income is daily salary times DiasProyecta. Its tax without employment
            ' subsidy is the reference both adjustments compare against.
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasPagoMES

            mISPT.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            ' A captured 51B takes Cap1 and skips the whole calculation, including the
            ' special-period clearing at the end.
            If mC.Item("51B").Capturado = True Then
                mC.Item("51B").Total = mC.Item("51B").Cap1
            Else
                Dim mISPT_86 As Double

                Dim mISPT30_86 As Double

                If mC.Item("30").Reglamento = 86 Then

                    If mC.Item("51B").Capturado = True Then
                        mISPT_86 = mC.Item("51B").Cap1
                    Else
                        ' Example: a taxable 3650 with DiasProyecta of 30.4 adds 3650 / 365 * 30.4
                        ' = 304 to the monthly base. If that raises the tax by 30.40, the rate is
                        ' 0.10 and the tax charged is 3650 * 0.10 = 365.
                        IngresoGravadoAdicional = (mC.Item("30").Total - mC.Item("EX30").Total)

                        IngresoAcumulado = (IngresoGravadoAdicional / 365) * DiasPagoMES
                        SueldoDiarioNuevo = (SueldoDiario) + IngresoAcumulado

                        mISPTX.CalculoReglamento113SinSubsEmp_(SueldoDiarioNuevo)
                        IsptNuevo = (mISPTX.ISPT - mISPT.ISPT)
                        ' A zero add-on would make the rate a division by zero, so the adjustment
                        ' is set to zero instead.
                        If IngresoAcumulado <> 0 Then
                            IsptPorPago = (IsptNuevo / IngresoAcumulado)
                            mISPT_86 = (IngresoGravadoAdicional * IsptPorPago)
                        Else
                            mISPT_86 = 0
                        End If

                        ' When an annual adjustment is captured with a nonzero Cap1 in 890Z or
                        ' 590Z, no concept 30 adjustment is charged; concept 21 is not affected by
                        ' this check.
                        If (mC.Item("890Z").Capturado = True Or mC.Item("590Z").Capturado) And (mC.Item("890Z").Cap1 <> 0 Or mC.Item("590Z").Cap1 <> 0) Then
                            mISPT_86 = 0
                        End If

                    End If
                Else
                    mISPT_86 = 0
                End If

                ' Concept 21 follows the same method but with a fixed 30.4 days instead of
                ' DiasProyecta.
                If mC.Item("21").Reglamento = 86 Then
                    IngresoGravadoAdicional21 = (mC.Item("21").Total - mC.Item("EX21").Total)

                    IngresoAcumulado21 = (IngresoGravadoAdicional21 / 365) * 30.4
                    Dim SueldoDiarioNuevo21 As Double
                    SueldoDiarioNuevo21 = (SueldoDiario) + IngresoAcumulado21

                    mISPT21x.CalculoReglamento113SinSubsEmp_(SueldoDiarioNuevo21)
                    Dim IsptNuevo21 As Double
                    IsptNuevo21 = (mISPT21x.ISPT - mISPT.ISPT)


                    If IngresoAcumulado21 <> 0 Then
                        IsptPorPago21 = (IsptNuevo21 / IngresoAcumulado21)
                        mISPT30_86 = (IngresoGravadoAdicional21 * IsptPorPago21)
                    Else
                        mISPT30_86 = 0
                    End If


                Else
                    mISPT30_86 = 0
                End If

                mC.Item("51B").Total = mISPT_86 + mISPT30_86
                ' In periods marked IsEspecial but not IsEspecial2, only 51B is withheld: regular
                ' tax, credit and the 51/51A net are zeroed. This only works if it runs after
                ' those are computed.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    mC.Item("51A").Total = 0
                    mC.Item("51").Total = 0
                    mC.Item("IMP1").Total = 0
                    mC.Item("CRED").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C for PGR3 income at the worker's average tax rate on a month's salary. It takes
    ''' the tax on daily salary times the days in the period's starting month, divides by that
    ''' salary, then multiplies by PGR3. Example: a 30-day month and daily 300 give 9000; a tax of
    ''' 900 is a rate of 0.10, so PGR3 2000 gets 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim SueldoDiario As Double
        Dim RazonIsptPGR3 As Double = 0
        Dim Pgr3 As Double
        Dim IsptPGR3 As Double
        Dim mISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' Captured amounts win in order Cap1, Cap2, Cap3; if all three are zero, the Total is
            ' set to zero.
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                Else
                    If mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    ElseIf mC.Cap3 <> 0 Then
                        mC.Total = mC.Cap3
                    Else
                        mC.Total = 0
                    End If
                End If
            Else
                Dim mDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                SueldoDiario = mTRABAJADOR.SueldoDiario * mDiasDelMes

                mISPT.CalculoReglamento113_(SueldoDiario)

                RazonIsptPGR3 = mISPT.ISPT / SueldoDiario

                Pgr3 = mCONCEPTOS("PGR3").Total
                IsptPGR3 = (Pgr3 * RazonIsptPGR3)

                mC.Total = IsptPGR3

            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured annual adjustment from 51D into 890Z (negative amount, stored positive) or
    ''' 590Z (positive amount). It then clears 51D entirely and unmarks it as captured, so a second
    ''' run does nothing. The 51B calculation checks the captured values of 890Z and 590Z, not the
    ''' Totals set here.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    If mC.Cap1 < 0 Then
                        ' Example: Cap1 of -250 sets 890Z to 250, while 400 sets 590Z to 400; the
                        ' other concept's Total is not touched.
                        mCONCEPTOS("890Z").Total = (mC.Cap1 * -1)
                    ElseIf mC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mC.Cap1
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
    ''' 51B takes the first nonzero of Cap1, Cap2 and Cap3. With none, its existing Total stays,
    ''' e.g. one set by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = .Item("51B").Cap1
                Else
                    If mCONCEPTOS("51B").Cap2 <> 0 Then
                        mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2
                    ElseIf mCONCEPTOS("51B").Cap3 <> 0 Then
                        mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a captured amount, charges 51C from pending balances. Each 51C balance contributes
    ''' its scheduled discount if the balance exceeds it; otherwise it contributes the whole
    ''' remaining balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim SaldoSubsidio As Double
            ' A captured 51C uses Cap1 only; Cap2 and Cap3 are ignored here.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each ms As CLS_SALDOS In mSALDOS
                        If ms.ClaveConcepto = "51C" Then

                            ' Example: balance 500 with discount 200 adds 200 and leaves 300;
                            ' balance 150 with discount 200 adds 150 and leaves 0. Amounts are
                            ' added to 51C's existing Total, while Saldo keeps only the last
                            ' matching record's remainder.
                            SaldoSubsidio = ms.Saldo - ms.Descuento
                            mCONCEPTOS("51C").Total += IIf(SaldoSubsidio > 0, ms.Descuento, ms.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(SaldoSubsidio > 0, SaldoSubsidio, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51E only takes captured amounts, the first nonzero of Cap1, Cap2 and Cap3; otherwise its
    ''' Total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                Else
                    If .Item("51E").Cap2 <> 0 Then
                        mCONCEPTOS("51E").Total = .Item("51E").Cap2
                    ElseIf .Item("51E").Cap3 <> 0 Then
                        mCONCEPTOS("51E").Total = .Item("51E").Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's IMSS contributions for concept 52 from the rate row in force at the
    ''' period start. There is one fee on integrated salary above three base wages, two fees on the
    ''' full integrated salary, and two fees on salary capped at a multiple of the base wage. Each
    ''' fee is multiplied by the contributing days.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim mC1 As CLS_CONCEPTO

            Dim SueldoDiarioIntegrado As Double
            Dim Filas() As DataRow
            Dim Fila As DataRow
            Dim CotCpt As Double
            Dim CotPdt As Double
            Dim CotCrpt As Double
            Dim CotIvt As Double
            Dim CotCvt As Double
            Dim CotCvst As Integer
            Dim CotIvst As Integer
            Dim SalarioMin As Double
            Dim mIPT02 As Double
            Dim mIPT03 As Double
            Dim mIPT05 As Double


            Dim mIPT06 As Double
            Dim mIPT13 As Double


            ' The base wage is the daily UMA when concept 52 has AplicaUma set to SI, else the
            ' minimum wage.
            Dim SalarioMinimoAUMA As Double = IIf(mC.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) 'para determinar el salario minimo
            Dim SalarioMinimoAUMA22 As Double = IIf(mC.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) 'para determinar el salario minimo
            Dim LiqVac As Double
            Dim mDiasEnMes As Double
            mDiasEnMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAusentismo As Double
            DiasAusentismo = mA.Item("DAUS").AcumuladoMensual - mA.Item("DIASP").AcumuladoMensual
            DiasAusentismo -= mA.Item("DIASM").AcumuladoMensual + mA.Item("DIAST").AcumuladoMensual
            If LiqVac >= 7 Then
                DiasAusentismo = DiasAusentismo - 7
            Else
                DiasAusentismo = 0
            End If



            Dim diasausentismo22 As Double
            diasausentismo22 = mC.Item("DAUS").Total
            Dim diasausentismo44 As Double
            diasausentismo44 = DiasAusentismo + diasausentismo22

            diasausentismo44 = IIf(diasausentismo44 < 0, 0, diasausentismo44)

            diasausentismo44 = 0

            ' Paid days in this payroll across all day concepts. Incapacity, DIASM and DIAST days
            ' are removed for every fee, and the last two fees also drop this payroll's DAUS days.
            Dim dpaTT = mC.Item("DNOM").Total + mC.Item("DVAC").Total + mC.Item("DPEND").Total + mC.Item("DIASC").Total + mC.Item("SEPD").Total + mC.Item("DFXV").Total + mC.Item("DPXP").Total + mC.Item("DIASZ").Total


            Dim mPPEDE As Double = 0
            If mDiasEnMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mPPEDE = 1
            End If

            mC1 = mCONCEPTOS("52")
            Dim dpa As Double
            Dim dpa88 As Double
            Dim dpa22 As Double
            Dim dpa33 As Double
            Dim dpa44 As Double
            dpa = dpaTT - (mC.Item("DINCAP").Total + mC.Item("DIASM").Total + mC.Item("DIAST").Total)
            dpa88 = dpaTT - (mC.Item("DINCAP").Total + mC.Item("DIASM").Total + mC.Item("DIAST").Total)
            dpa22 = dpaTT - (mC.Item("DINCAP").Total + mC.Item("DIASM").Total + mC.Item("DIAST").Total)
            dpa33 = dpaTT - diasausentismo22 - (mC.Item("DINCAP").Total + mC.Item("DIASM").Total + mC.Item("DIAST").Total)
            dpa44 = dpaTT - diasausentismo22 - (mC.Item("DINCAP").Total + mC.Item("DIASM").Total + mC.Item("DIAST").Total)


            ' A captured 52 takes Cap1 and skips the calculation.
            If mC1.Capturado = True Then
                mC.Item("52").Total = mC.Item("52").Cap1
            Else

                SueldoDiarioIntegrado = mT.SueldoIntegrado
                ' Rates come from the latest dbPORCIMSS row dated on or before the period start.
                ' The date is written MM/dd/yyyy in invariant culture inside # delimiters, as
                ' DataTable.Select filters expect. With no row, all rates stay zero and so does
                ' every contribution; a DBNull column also counts as zero.
                Filas = dbPORCIMSS.Select("FECHA<=#" & mP.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If Filas.Length > 0 Then
                    Fila = Filas(0)
                    CotCpt = IIf(IsDBNull(Fila("cpt")) = False, Fila("cpt"), 0)
                    CotPdt = IIf(IsDBNull(Fila("pdt")) = False, Fila("pdt"), 0)
                    CotCrpt = IIf(IsDBNull(Fila("crpt")) = False, Fila("crpt"), 0)
                    CotIvt = IIf(IsDBNull(Fila("ivt")) = False, Fila("ivt"), 0)
                    CotCvt = IIf(IsDBNull(Fila("cvt")) = False, Fila("cvt"), 0)
                    ' The two cap multiples are Integer, so fractional values in those columns are
                    ' rounded on assignment.
                    CotCvst = IIf(IsDBNull(Fila("cvst")) = False, Fila("cvst"), 0)
                    CotIvst = IIf(IsDBNull(Fila("ivst")) = False, Fila("ivst"), 0)
                End If
                SalarioMin = SalarioMinimoAUMA

                ' Example: integrated salary 500, base 100 and rate 0.40 over 15 days give (500 -
                ' 300) * 0.004 * 15 = 12. Below three base wages the result is negative and is
                ' floored at 0.
                mIPT02 = (SueldoDiarioIntegrado - (3 * SalarioMin)) * (CotCpt / 100) * dpa

                If mIPT02 < 0 Then
                    mIPT02 = 0
                End If
                mIPT03 = (SueldoDiarioIntegrado * (CotPdt / 100)) * dpa88
                mIPT05 = (SueldoDiarioIntegrado * (CotCrpt / 100)) * dpa22

                ' Salary for this fee is capped at CotIvst base wages: with a cap of 25 and base
                ' 100, an integrated salary of 3000 is charged on 2500.
                If mT.SueldoIntegrado >= (CotIvst * SalarioMin) Then
                    mIPT06 = (SalarioMin * CotIvst * (CotIvt / 100)) * dpa33
                Else
                    mIPT06 = ((mT.SueldoIntegrado * (CotIvt / 100)) * dpa33)
                End If

                If mT.SueldoIntegrado >= (CotCvst * SalarioMin) Then
                    mIPT13 = (SalarioMin * CotCvst * (CotCvt / 100)) * dpa44
                Else
                    mIPT13 = (mT.SueldoIntegrado * (CotCvt / 100)) * dpa44
                End If

                If mIPT02 < 0 Then
                    mIPT02 = 0
                End If

                ' Workers earning at most SalarioMinimoDf, whatever AplicaUma says, have nothing
                ' withheld in 52; the full amount is recorded in PCOSM. Otherwise 52 carries the
                ' amount and 52A is cleared.
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS.Item("52").Total = 0
                    mCONCEPTOS("PCOSM").Total = mIPT02 + mIPT03 + mIPT05 + mIPT06 + mIPT13
                Else
                    mCONCEPTOS.Item("52").Total = (mIPT02 + mIPT03 + mIPT05 + mIPT06 + mIPT13)
                    mCONCEPTOS.Item("52A").Total = 0
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 sets both 53 and 45 to Cap1; otherwise 53 copies 45's Total, so 45 must be
    ''' computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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

End Class
