' Alternative routines that compute the income-tax concepts of one worker's payroll by changing
' the concept objects in the collection passed in, since the class declares no fields. Each
' routine reads the current period's totals from mCONCEPTOS and, where it takes mANUALES, the
' month's accumulations. It projects a monthly income figure and looks up the three tax tables by
' it. It writes IMP1 (tax), CRED and sometimes SUBS, then nets them into 51 when the result is
' positive or 51A when it is negative. Captured amounts in Cap1, Cap2 and Cap3 override computed
' totals. Other routines fill 51B, 51C and 51D, and every routine shows any exception in a message
' box and swallows it, leaving totals already written in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_SALARIOS

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prorates a monthly tax to the days paid in this period: it projects the month's income from
    ''' the days worked so far, applies the table formula, subtracts tax already withheld this
    ''' month, and scales the rest back down to the current days.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' On an exception the message names the worker by Clave, and concept totals set before the
        ' failure stay changed.
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPer As CLS_PERIODO = mPERIODO
                Dim mAcum As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mSACUM As Double


                ''' <summary>
                ''' IMPUESTO SOBRE LA RENTA
                ''' </summary>
                Dim ISPT As Double
                Dim dLimiteInferior As Double
                Dim mGravNOM As Double
                Dim mGravO As Double
                Dim mGrav As Double
                Dim nEXC As Double
                ' DiasProyecta is the month length used for projection, taken from the global
                ' parameters.
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim mDiasN As Double
                Dim mDiasO As Double
                Dim mDias As Double
                Dim dLimiteInferior_SUBS As Double
                Dim ISPT_SUBS As Double
                Dim nEXC_SUBS As Double
                Dim ISPT_CRED As Double
                Dim Exedente As Double
                Dim Ingresos100 As Double
                Dim INGRESOS As Double
                Dim dSueldoDiario As Double
                Dim tbl As DataTable
                Dim AJUSTE As Double

                Dim oTabla As CLS_TABLAS_IMPUESTOS
                Dim oTablaSubs As CLS_TABLAS_IMPUESTOS
                Dim oTablaCred As CLS_TABLAS_IMPUESTOS

                ' The days of the current period are summed from five day concepts, while the
                ' accumulated days below use four of them, leaving out DVAC.
                mDiasN = mCON("DVIG").Total + mCON("DPEND").Total + mCON("DVAC").Total + mCON("DIASC").Total + mCON("SEPD").Total
                mDiasO = mAcum("DVIG").AcumuladoMensual + mAcum("DPEND").AcumuladoMensual + mAcum("DIASC").AcumuladoMensual + mAcum("SEPD").AcumuladoMensual
                mDias = mDiasN + mDiasO

                If mCON("PGR1").Total > 0 Then
                    ' Income so far in the month is projected to a full month. For example, with
                    ' 6000 accumulated, 4000 now, 30 days in total and DiasProyecta 30.4, the
                    ' result is 10000 / 30 * 30.4 = 10133.33. IIf evaluates both arguments, but
                    ' Double division by zero gives Infinity or NaN instead of raising, and the
                    ' result is then discarded.
                    Ingresos100 = IIf(mDiasN > 0, (mAcum("PGR1").AcumuladoMensual + mCON("PGR1").Total) / mDias * DiasProyecta, 0)


                    ' The first non-zero captured amount replaces the PGR1 total, and the
                    ' projection is then rebuilt from the current period alone, dropping the
                    ' accumulated income.
                    If mCON("PGR1").Cap1 <> 0 Then
                        mCON("PGR1").Total = mCON("PGR1").Cap1
                        Ingresos100 = IIf(mDiasN > 0, (mCON("PGR1").Total / mDiasN) * DiasProyecta, 0)
                    ElseIf mCON("PGR1").Cap2 <> 0 Then
                        mCON("PGR1").Total = mCON("PGR1").Cap2
                        Ingresos100 = IIf(mDiasN > 0, (mCON("PGR1").Total / mDiasN) * DiasProyecta, 0)
                    ElseIf mCON("PGR1").Cap3 <> 0 Then
                        mCON("PGR1").Total = mCON("PGR1").Cap3
                        Ingresos100 = IIf(mDiasN > 0, (mCON("PGR1").Total / mDiasN) * DiasProyecta, 0)
                    End If
                    ' All three tables are looked up by the same projected monthly income.
                    oTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingresos100)
                    oTablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingresos100)
                    oTablaCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingresos100)

                    dLimiteInferior = oTabla.LimiteInferior
                    dSueldoDiario = oTabla.CuotaFija
                    Exedente = oTabla.Excedente / 100
                    ' Table formula: the income above the lower limit times the marginal
                    ' percentage, plus the fixed fee. For example, (10000 - 8000) * 0.10 + 500 =
                    ' 700.
                    INGRESOS = ((Ingresos100 - dLimiteInferior) * Exedente) + dSueldoDiario
                    ' Subtracting the tax already accumulated this month leaves only what is still
                    ' owed.
                    INGRESOS = INGRESOS - mAcum("IMP1").AcumuladoMensual

                    ' The remaining monthly tax is scaled to the days paid now. For example, 700 /
                    ' 30.4 * 15 = 345.39.
                    mCON("IMP1").Total = (INGRESOS / DiasProyecta) * mDiasN
                    ' A captured IMP1 is used only when the concept is flagged Capturado. With all
                    ' three amounts zero, the computed value stays.
                    If mCON("IMP1").Capturado Then
                        If mCON("IMP1").Cap1 <> 0 Then
                            mCON("IMP1").Total = mCON("IMP1").Cap1
                        ElseIf mCON("IMP1").Cap2 <> 0 Then
                            mCON("IMP1").Total = mCON("IMP1").Cap2
                        ElseIf mCON("IMP1").Cap3 <> 0 Then
                            mCON("IMP1").Total = mCON("IMP1").Cap3
                        End If
                    End If
                    '----------------------------------------------
                    'CALCULO DE ISPT-SUBS
                    '-----------------------------------------------
                    mCON("SUBS").Total = 0
                    '--------------------------------------------------
                    dSueldoDiario = oTablaCred.CuotaFija
                    ' The credit follows the same pattern: the fixed credit amount from the third
                    ' table, less the credit already given this month, then prorated to the
                    ' current days.
                    dSueldoDiario = dSueldoDiario - mAcum("CRED").AcumuladoMensual
                    mCON("CRED").Total = (dSueldoDiario / DiasProyecta) * mDiasN
                    ' Unlike IMP1, CRED overrides are applied without checking Capturado.
                    If mCON("CRED").Cap1 <> 0 Then
                        mCON("CRED").Total = mCON("CRED").Cap1
                    ElseIf mCON("CRED").Cap2 <> 0 Then
                        mCON("CRED").Total = mCON("CRED").Cap2
                    ElseIf mCON("CRED").Cap3 <> 0 Then
                        mCON("CRED").Total = mCON("CRED").Cap3
                    End If
                Else
                    ' Without current taxable income, all three components are cleared, so the net
                    ' below is zero.
                    mCON("IMP1").Total = 0
                    mCON("SUBS").Total = 0
                    mCON("CRED").Total = 0

                End If

                ' The net splits by sign: a positive net goes to 51 and a negative net to 51A,
                ' kept as a negative number. When the net is exactly zero neither branch runs, so
                ' 51 and 51A keep their earlier totals.
                AJUSTE = mCON("IMP1").Total - (mCON("SUBS").Total + mCON("CRED").Total)
                If AJUSTE > 0 Then
                    mCON("51").Total = AJUSTE
                    mCON("51A").Total = 0
                ElseIf AJUSTE < 0 Then
                    mCON("51").Total = 0
                    mCON("51A").Total = AJUSTE
                End If

                ' A captured 51 first clears 51A. If all three captured amounts are zero, the
                ' computed 51 stays.
                If mCON("51").Capturado Then
                    mCON("51A").Total = 0
                    If mCON("51").Cap1 <> 0 Then
                        mCON("51").Total = mCON("51").Cap1
                    ElseIf mCON("51").Cap2 <> 0 Then
                        mCON("51").Total = mCON("51").Cap2
                    ElseIf mCON("51").Cap3 <> 0 Then
                        mCON("51").Total = mCON("51").Cap3
                    End If
                End If

                ' This check runs after the one for 51, so when both are captured 51A wins and 51
                ' ends at zero.
                If mCON("51A").Capturado Then
                    mCON("51").Total = 0
                    If mCON("51A").Cap1 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap1
                    ElseIf mCON("51A").Cap2 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap2
                    ElseIf mCON("51A").Cap3 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap3
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the remaining monthly tax evenly over the payroll periods still left in the month,
    ''' rather than prorating by days.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPer As CLS_PERIODO = mPERIODO
                Dim mAcum As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mSACUM As Double


                ''' <summary>
                ''' IMPUESTO SOBRE LA RENTA
                ''' </summary>
                Dim dSemanasMes As Integer
                Dim ISPT As Double
                Dim dLimiteInferior As Double
                Dim mGravNOM As Double
                Dim mGravO As Double
                Dim mGrav As Double
                Dim nEXC As Double
                Dim DiasAguinaldo As Double
                Dim ingresos100 As Double
                Dim ISPT_SUBS As Double
                Dim nEXC_SUBS As Double
                Dim ISPT_CRED As Double
                Dim RESULT As Double
                Dim ExcedenteMontoO As Double
                Dim ExcedenteMontoNo As Double
                Dim Exedente As Double
                Dim oTabla As CLS_TABLAS_IMPUESTOS
                Dim oTablaSubs As CLS_TABLAS_IMPUESTOS
                Dim oTablaCred As CLS_TABLAS_IMPUESTOS
                Dim DiasRestantes As Integer

                ' This counts the periods left in the month, the current one included. For
                ' example, 4 periods with the current one second gives 3. The clamp keeps the
                ' later divisions from being by zero or a negative count.
                DiasRestantes = oPer.SecuenciasMes - oPer.SecuenciaActual + 1
                If DiasRestantes <= 0 Then DiasRestantes = 1

                ' A captured PGR1 always takes Cap1, even when it is zero, and is used directly as
                ' the monthly income with no projection.
                If mCON("PGR1").Capturado Then
                    mCON("PGR1").Total = mCON("PGR1").Cap1
                    ingresos100 = mCON("PGR1").Total
                Else
                    ' Without a capture, the current period's income is assumed to repeat in each
                    ' remaining period. For example, 3000 * 3 + 3000 accumulated = 12000.
                    ingresos100 = (mCON("PGR1").Total * DiasRestantes) + mAcum("PGR1").AcumuladoMensual
                End If

                If mCON("PGR1").Total > 0 Then

                    oTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresos100)
                    oTablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresos100)
                    oTablaCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresos100)

                    ' A captured IMP1 takes Cap1 as the monthly amount. It is still divided by
                    ' DiasRestantes below.
                    If mCON("IMP1").Capturado Then
                        mCON("IMP1").Total = mCON("IMP1").Cap1
                    Else
                        dLimiteInferior = oTabla.LimiteInferior
                        mGravNOM = oTabla.CuotaFija
                        nEXC = oTabla.Excedente / 100
                        ISPT = ((ingresos100 - dLimiteInferior) * nEXC) + mGravNOM
                        ' What is left to withhold is the month's table tax minus the tax already
                        ' accumulated.
                        mCON("IMP1").Total = ISPT - mAcum("IMP1").AcumuladoMensual
                    End If

                    '----------------------------------------------+
                    ' CREDITO AL SALARIO PAGADO                     |
                    '----------------------------------------------+
                    If mCON("CRED").Capturado Then
                        mCON("CRED").Total = mCON("CRED").Cap1
                    Else
                        mGravO = oTablaCred.CuotaFija
                        ' The credit still due is the table's fixed credit minus the credit
                        ' already given this month.
                        mCON("CRED").Total = mGravO - mAcum("CRED").AcumuladoMensual
                    End If

                    '-----------------------POR PERIODO----------------------------------------
                    mCON("IMP1").Total = mCON("IMP1").Total / DiasRestantes
                    mCON("CRED").Total = mCON("CRED").Total / DiasRestantes
                Else
                    mCON("IMP1").Total = 0
                    mCON("CRED").Total = 0
                    mCON("SUBS").Total = 0
                End If

                '----------------------------------------------+
                ' RESULTADO                                    |
                '----------------------------------------------+
                RESULT = mCON("IMP1").Total - mCON("CRED").Total
                If RESULT > 0 Then
                    mCON("51").Total = RESULT
                    mCON("51A").Total = 0
                ElseIf RESULT < 0 Then
                    mCON("51").Total = 0
                    mCON("51A").Total = RESULT
                End If

                ' A captured 51 overrides the computed value and then clears 51A. The 51A block
                ' runs after it, so a captured 51A prevails when both are captured.
                If mCON("51").Capturado Then
                    If mCON("51").Cap1 <> 0 Then
                        mCON("51").Total = mCON("51").Cap1
                    ElseIf mCON("51").Cap2 <> 0 Then
                        mCON("51").Total = mCON("51").Cap2
                    ElseIf mCON("51").Cap3 <> 0 Then
                        mCON("51").Total = mCON("51").Cap3
                    End If
                    mCON("51A").Total = 0
                End If
                If mCON("51A").Capturado Then
                    If mCON("51A").Cap1 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap1
                    ElseIf mCON("51A").Cap2 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap2
                    ElseIf mCON("51A").Cap3 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap3
                    End If
                    mCON("51").Total = 0
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's income from pay received so far plus the daily salary over the days
    ''' still to be paid. It then splits the month's tax and credit by weekly or fortnightly period
    ''' and settles negative balances only at month end.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPer As CLS_PERIODO = mPERIODO
                Dim mAcum As CLS_COLLECTION_CONCEPTOS = mANUALES

                ''' <summary>
                ''' IMPUESTO SOBRE LA RENTA
                ''' </summary>
                Dim DiasProyecta As Integer
                Dim DiasProyectaPeriodo As Integer
                Dim ISPT As Double
                Dim dLimiteInferior As Double
                Dim mGravNOM As Double
                Dim mGravO As Double
                Dim mGrav As Double
                Dim nEXC As Double
                Dim DiasRestantes As Double
                Dim Excedente As Double

                Dim dLimiteInferior_SUBS As Double
                Dim ISPT_SUBS As Double
                Dim nEXC_SUBS As Double
                Dim ISPT_CRED As Double

                '-----------valores para la proyeccion al mes---------
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim Ingresos100 As Double
                Dim INGRESOS As Double
                Dim DIASMES As Double
                Dim DiasIng As Double
                Dim DiasNomina As Integer
                Dim DiasO As Double
                Dim ING_DIARIO As Double
                Dim RESULT As Double
                Dim IMP1_CALCULO As Double
                Dim CRED_CALCULO As Double
                Dim IMP1_CRED As Double

                Dim oTabla As CLS_TABLAS_IMPUESTOS
                Dim oTablaSubs As CLS_TABLAS_IMPUESTOS
                Dim oTablaCred As CLS_TABLAS_IMPUESTOS
                '------------------------------------------------------------

                DiasRestantes = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
                If DiasRestantes <= 0 Then DiasRestantes = 1
                ' Any category other than SEMANAL is treated as 15-day periods.
                DiasNomina = IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)
                ' These are the days still to be paid after the current period, zero at month end.
                ' For example, weekly with 3 periods left: 3 * 7 - 7 = 14.
                DiasIng = IIf(oPeriodo.IsMesFin, 0, DiasRestantes * DiasNomina)
                If DiasIng > 0 Then DiasIng = DiasIng - DiasNomina
                ' DIASMES counts the remaining days including the current period, such as 21 in
                ' the same example. It is zero only at month end, where the branches that divide
                ' by it are not taken.
                DIASMES = IIf(oPeriodo.IsMesFin, 0, DiasRestantes * DiasNomina)
                ' DiasProyectaPeriodo is the full month in payroll days. For example, 4 weekly
                ' periods give 28. It is used to prorate a negative balance at month end.
                DiasProyectaPeriodo = oPeriodo.SecuenciasMes * DiasNomina
                DiasO = mCON("DVIG").Total + mCON("SEPD").Total + mCON("DVAC").Total
                ' DiasProyecta is an Integer here, so with Option Strict Off the summed days are
                ' rounded implicitly.
                DiasProyecta = DiasO + mAcum("DVIG").AcumuladoMensual + mAcum("SEPD").AcumuladoMensual + mAcum("DVAC").AcumuladoMensual

                If mCON("PGR1").Capturado Then
                    mCON("PGR1").Total = mCON("PGR1").Cap1
                    Ingresos100 = mCON("PGR1").Total
                Else
                    ' The projected income is the current PGR1, plus the accumulated PGR1, plus
                    ' the daily salary for the unpaid days. For example, 2100 + 4200 + 300 * 14 =
                    ' 10500.
                    Ingresos100 = mCON("PGR1").Total + mAcum("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * DiasIng)
                End If

                If mCON("PGR1").Total > 0 Then

                    oTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingresos100)
                    oTablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingresos100)
                    oTablaCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingresos100)

                    If mCON("IMP1").Capturado Then
                        mCON("IMP1").Total = mCON("IMP1").Cap1
                    Else
                        dLimiteInferior = oTabla.LimiteInferior
                        mGravNOM = oTabla.CuotaFija
                        nEXC = oTabla.Excedente / 100
                        INGRESOS = ((Ingresos100 - dLimiteInferior) * nEXC) + mGravNOM

                        ' IMP1 is set only for SEMANAL and QUINCENAL. Any other category leaves
                        ' IMP1 with the total it already had.
                        If oPeriodo.Categoria = "SEMANAL" Then
                            If oPeriodo.IsMesFin Then
                                ' Each branch returns zero when no days have been worked at all.
                                If (DiasProyecta + DiasO) = 0 Then
                                    mCON("IMP1").Total = 0
                                Else
                                    ' At month end the whole remaining tax is charged in this
                                    ' period.
                                    mCON("IMP1").Total = INGRESOS - mAcum("IMP1").AcumuladoMensual
                                End If
                            Else
                                If (DiasProyecta + DiasO) = 0 Then
                                    mCON("IMP1").Total = 0
                                Else
                                    ' Before month end, the remaining tax is prorated by the
                                    ' current days over the days left. For example, (1500 - 300) /
                                    ' 21 * 7 = 400.
                                    mCON("IMP1").Total = ((INGRESOS - mAcum("IMP1").AcumuladoMensual) / DIASMES) * DiasO
                                End If
                            End If
                        End If
                        If oPeriodo.Categoria = "QUINCENAL" Then
                            If oPeriodo.IsMesFin Then
                                If (DiasProyecta + DiasO) = 0 Then
                                    mCON("IMP1").Total = 0
                                Else
                                    mCON("IMP1").Total = INGRESOS - mAcum("IMP1").AcumuladoMensual
                                End If

                            Else
                                If (DiasProyecta + DiasO) = 0 Then
                                    mCON("IMP1").Total = 0
                                Else
                                    ' In the fortnightly branch the accumulated IMP1 is not
                                    ' subtracted before prorating, unlike the weekly branch.
                                    mCON("IMP1").Total = (INGRESOS / DIASMES) * DiasO
                                End If
                            End If
                        End If
                    End If
                    '----------------------------------------------+
                    ' CREDITO AL SALARIO PAGADO                     |
                    '----------------------------------------------+
                    If mCON("CRED").Capturado Then
                        mCON("CRED").Total = mCON("CRED").Cap1
                    Else
                        mGravO = oTablaCred.CuotaFija
                        ' The same weekly and fortnightly split applies to the credit, but only
                        ' when the table gives a positive credit.
                        If mGravO > 0 Then
                            If oPeriodo.Categoria = "SEMANAL" Then
                                If oPeriodo.IsMesFin Then
                                    If (DiasProyecta + DiasO) = 0 Then
                                        mCON("CRED").Total = 0
                                    Else
                                        mCON("CRED").Total = mGravO - mAcum("CRED").AcumuladoMensual
                                    End If

                                Else
                                    If (DiasProyecta + DiasO) = 0 Then
                                        mCON("CRED").Total = 0
                                    Else
                                        mCON("CRED").Total = ((mGravO - mAcum("CRED").AcumuladoMensual) / DIASMES) * DiasO
                                    End If
                                End If
                            End If
                            If oPeriodo.Categoria = "QUINCENAL" Then
                                If oPeriodo.IsMesFin Then
                                    If (DiasProyecta + DiasO) = 0 Then
                                        mCON("CRED").Total = 0
                                    Else
                                        mCON("CRED").Total = mGravO - mAcum("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If (DiasProyecta + DiasO) = 0 Then
                                        mCON("CRED").Total = 0
                                    Else
                                        ' As with IMP1, the fortnightly mid-month credit does not
                                        ' subtract the accumulated credit.
                                        mCON("CRED").Total = (mGravO / DIASMES) * DiasO
                                    End If

                                End If
                            End If
                        Else
                            ' When the table gives no credit, any credit already given this month
                            ' becomes a negative CRED. For example, with 120 accumulated CRED is
                            ' -120 and the net rises by 120.
                            mCON("CRED").Total = 0
                            If mAcum("CRED").AcumuladoMensual > 0 Then
                                mCON("CRED").Total = mAcum("CRED").AcumuladoMensual * -1
                            End If
                        End If

                    End If
                Else
                    mCON("IMP1").Total = 0
                    mCON("CRED").Total = 0
                End If

                ' Positive nets go to 51 and negative ones to 51A. A net of exactly zero leaves
                ' both unchanged.
                RESULT = mCON("IMP1").Total - mCON("CRED").Total
                If RESULT > 0 Then
                    mCON("51").Total = RESULT
                    mCON("51A").Total = 0
                ElseIf RESULT < 0 Then
                    mCON("51").Total = 0
                    mCON("51A").Total = RESULT
                End If

                ' Before month end a negative net is not paid out: 51 and 51A are cleared and CRED
                ' is set equal to IMP1, so the credit only offsets the tax until the month closes.
                If Not oPeriodo.IsMesFin And mCON("51A").Total <> 0 Then
                    mCON("51").Total = 0
                    mCON("51A").Total = 0
                    mCON("CRED").Total = mCON("IMP1").Total

                End If
                If oPeriodo.IsMesFin And mCON("51A").Total < 0 Then
                    ' At month end a negative 51A is scaled by the days worked over the month's
                    ' payroll days. For example, -200 / 28 * 21 = -150.
                    mCON("51A").Total = (mCON("51A").Total / DiasProyectaPeriodo) * (mAcum("DVIG").AcumuladoMensual + DiasO)
                End If

                ' Captured amounts override the computed ones, and each override clears the other
                ' concept. Because 51A is checked last, it wins when both are captured.
                If mCON("51").Capturado Then
                    If mCON("51").Cap1 <> 0 Then
                        mCON("51").Total = mCON("51").Cap1
                    ElseIf mCON("51").Cap2 <> 0 Then
                        mCON("51").Total = mCON("51").Cap2
                    ElseIf mCON("51").Cap3 <> 0 Then
                        mCON("51").Total = mCON("51").Cap3
                    End If
                    mCON("51A").Total = 0
                End If
                If mCON("51A").Capturado Then
                    If mCON("51A").Cap1 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap1
                    ElseIf mCON("51A").Cap2 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap2
                    ElseIf mCON("51A").Cap3 <> 0 Then
                        mCON("51A").Total = mCON("51A").Cap3
                    End If
                    mCON("51").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax, the subsidy split and the credit for the days paid, with no monthly
    ''' accumulation: the period's income is projected to a month, taxed, and scaled back down.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPer As CLS_PERIODO = mPERIODO

                ''' <summary>
                ''' IMPUESTO SOBRE LA RENTA
                ''' </summary>
                Dim ISPT As Double
                Dim dLimiteInferior As Double
                Dim mGravNOM As Double
                Dim mGravO As Double
                Dim mGrav As Double
                Dim nEXC As Double
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim mDiasN As Double
                Dim mDiasO As Double
                Dim mDias As Double
                Dim dLimiteInferior_SUBS As Double
                Dim ISPT_SUBS As Double
                Dim nEXC_SUBS As Double
                Dim ISPT_CRED As Double
                Dim Exedente As Double
                Dim Ingresos100 As Double
                Dim INGRESOS As Double
                Dim dSueldoDiario As Double
                Dim tbl As DataTable
                Dim AJUSTE As Double

                Dim oTabla As CLS_TABLAS_IMPUESTOS
                Dim oTablaSubs As CLS_TABLAS_IMPUESTOS
                Dim oTablaCred As CLS_TABLAS_IMPUESTOS

                ' The month length is fixed here, replacing the value loaded from gPARAMS02 on the
                ' declaration line.
                DiasProyecta = 30.4166

                ' With mDiasN = 0 the projected base is 0, so the prorated amounts are 0.
                mDiasN = mCON("DNOM").Total + mCON("DPEND").Total
                ' PGR1 overrides are applied without checking Capturado.
                If mCON("PGR1").Cap1 <> 0 Then
                    mCON("PGR1").Total = mCON("PGR1").Cap1
                ElseIf mCON("PGR1").Cap2 <> 0 Then
                    mCON("PGR1").Total = mCON("PGR1").Cap2
                ElseIf mCON("PGR1").Cap3 <> 0 Then
                    mCON("PGR1").Total = mCON("PGR1").Cap3
                End If
                ' Projection to a month. For example, 4500 over 15 days gives 4500 / 15 * 30.4166
                ' = 9124.98.
                Ingresos100 = IIf(mDiasN <> 0, (mCON("PGR1").Total / mDiasN) * DiasProyecta, 0)


                oTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingresos100)
                oTablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingresos100)
                oTablaCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingresos100)

                dLimiteInferior = oTabla.LimiteInferior
                dSueldoDiario = oTabla.CuotaFija
                Exedente = oTabla.Excedente / 100
                INGRESOS = ((Ingresos100 - dLimiteInferior) * Exedente) + dSueldoDiario

                ' Monthly tax scaled to the paid days. With mDiasN at zero it is zero.
                mCON("IMP1").Total = (INGRESOS / DiasProyecta) * mDiasN
                If mCON("IMP1").Capturado Then
                    If mCON("IMP1").Cap1 <> 0 Then
                        mCON("IMP1").Total = mCON("IMP1").Cap1
                    ElseIf mCON("IMP1").Cap2 <> 0 Then
                        mCON("IMP1").Total = mCON("IMP1").Cap2
                    ElseIf mCON("IMP1").Cap3 <> 0 Then
                        mCON("IMP1").Total = mCON("IMP1").Cap3
                    End If
                End If

                '----------------------------------------------------------------------
                'Calculo Impuesto-Subsidio
                dLimiteInferior_SUBS = oTablaSubs.LimiteInferior
                dSueldoDiario = oTablaSubs.CuotaFija
                nEXC_SUBS = oTablaSubs.Excedente / 100

                ' The subsidy's share is taken as FactorSubcidio times the second table's amount,
                ' and SUBN below receives the rest.
                ISPT_SUBS = ((Ingresos100 - dLimiteInferior_SUBS) * Exedente * nEXC_SUBS + dSueldoDiario) * gPARAMS02.FactorSubcidio
                mCON("SUBS").Total = (ISPT_SUBS / DiasProyecta) * mDiasN
                ' SUBN is the same pre-factor amount minus ISPT_SUBS, prorated, so SUBS plus SUBN
                ' equals the whole prorated amount.
                mCON("SUBN").Total = ((Ingresos100 - dLimiteInferior_SUBS) * Exedente * nEXC_SUBS + dSueldoDiario - ISPT_SUBS) / DiasProyecta * mDiasN
                '--------------------------------------------------
                dSueldoDiario = oTablaCred.CuotaFija
                mCON("CRED").Total = (dSueldoDiario / DiasProyecta) * mDiasN
                If mCON("CRED").Cap1 <> 0 Then
                    mCON("CRED").Total = mCON("CRED").Cap1
                ElseIf mCON("CRED").Cap2 <> 0 Then
                    mCON("CRED").Total = mCON("CRED").Cap2
                ElseIf mCON("CRED").Cap3 <> 0 Then
                    mCON("CRED").Total = mCON("CRED").Cap3
                End If

                ' Here a net of exactly zero takes the Else branch, so both 51 and 51A become
                ' zero.
                AJUSTE = mCON("IMP1").Total - (mCON("SUBS").Total + mCON("CRED").Total)
                If AJUSTE > 0 Then
                    mCON("51").Total = AJUSTE
                    mCON("51A").Total = 0
                Else
                    mCON("51").Total = 0
                    mCON("51A").Total = AJUSTE
                End If

                ' A captured 51 overrides the total but does not clear 51A.
                If mCON("51").Capturado Then
                    If mCON("51").Cap1 <> 0 Then
                        mCON("51").Total = mCON("51").Cap1
                    ElseIf mCON("51").Cap2 <> 0 Then
                        mCON("51").Total = mCON("51").Cap2
                    ElseIf mCON("51").Cap3 <> 0 Then
                        mCON("51").Total = mCON("51").Cap3
                    End If
                End If

                ' 51A overrides are applied whenever a captured amount is non-zero, without
                ' checking Capturado.
                If mCON("51A").Cap1 <> 0 Then
                    mCON("51A").Total = mCON("51A").Cap1
                ElseIf mCON("51A").Cap2 <> 0 Then
                    mCON("51A").Total = mCON("51A").Cap2
                ElseIf mCON("51A").Cap3 <> 0 Then
                    mCON("51A").Total = mCON("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out the tax on the taxable part of concepts 30 and 21, using the effective rate found
    ''' by adding a 30-day share of that amount to a 30-day salary, and stores the sum in 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oIMPUESTOS_0 As New CLS_IMPUESTOS
        Dim oIMPUESTOS_SC As New CLS_IMPUESTOS
        Dim oIMPUESTOS_S21C As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim SueldoDiario As Double
                Dim SueldoExcento As Double
                Dim DiasAguinaldo As Integer = 30
                Dim SueldoPeriodo As Double
                Dim BaseGravable_AguiSC As Double
                Dim BaseGravable_AguiS21C As Double
                Dim BaseGravable_0 As Double
                Dim BaseGravable_SC As Double
                Dim BaseGravable_S21C As Double
                Dim ISPT_SC As Double
                Dim ISPT_S21C As Double
                Dim Tasa_Calculo_XC As Double
                Dim ISPT_0 As Double
                Dim ISPT_AguinaldoExcedente_SC As Double
                Dim ISPT_AguinaldoExcedente_S21C As Double
                Dim BaseGravable_Agui_0 As Double

                '---------------------------
                SueldoDiario = mTRABAJADOR.SueldoDiario
                ' Tax on 30 days of salary alone is the baseline that each extra tax is measured
                ' against.
                SueldoPeriodo = SueldoDiario * DiasAguinaldo

                '------------------aguinaldo(sin captura)-------------------------- 
                oIMPUESTOS_0.CalculoReglamento113_(SueldoPeriodo)

                '---------------------SOLO CALCULAR EL AGUINALDO EXCEDENTE -----------
                If .Item("30").Reglamento = 86 Then
                    ' The taxable part is the concept's total minus its EX30 counterpart.
                    BaseGravable_0 = .Item("30").Total - .Item("EX30").Total
                    ' A 30-day share of the yearly amount. For example, 3650 / 365 * 30 = 300.
                    BaseGravable_AguiSC = (BaseGravable_0 / 365) * DiasAguinaldo
                    BaseGravable_Agui_0 = SueldoPeriodo + BaseGravable_AguiSC
                    oIMPUESTOS_SC.CalculoReglamento113_(BaseGravable_Agui_0)

                    ' The extra tax caused by the added share, divided by that share, gives the
                    ' marginal rate applied to the whole taxable amount. For example, if the tax
                    ' rises by 45 on a 300 share, the rate is 0.15 and 3650 * 0.15 = 547.5.
                    ISPT_AguinaldoExcedente_SC = oIMPUESTOS_SC.ISPT - oIMPUESTOS_0.ISPT
                    ' A zero share means nothing is taxable, and the check also avoids dividing by
                    ' zero.
                    If BaseGravable_AguiSC <> 0 Then
                        Tasa_Calculo_XC = ISPT_AguinaldoExcedente_SC / BaseGravable_AguiSC
                        ISPT_0 = BaseGravable_0 * Tasa_Calculo_XC
                    Else
                        ISPT_0 = 0
                    End If
                Else
                    ISPT_0 = 0
                End If
                '----------------prima vacacional por bono 86--------------------
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 follows the same steps with EX21 and its own tax object, compared
                    ' against the same baseline.
                    BaseGravable_S21C = .Item("21").Total - .Item("EX21").Total
                    BaseGravable_AguiS21C = (BaseGravable_S21C / 365) * DiasAguinaldo
                    BaseGravable_SC = SueldoPeriodo + BaseGravable_AguiS21C
                    oIMPUESTOS_S21C.CalculoReglamento113_(BaseGravable_SC)
                    ISPT_AguinaldoExcedente_S21C = oIMPUESTOS_S21C.ISPT - oIMPUESTOS_0.ISPT
                    If BaseGravable_AguiS21C <> 0 Then
                        Tasa_Calculo_XC = ISPT_AguinaldoExcedente_S21C / BaseGravable_AguiS21C
                        ISPT_S21C = BaseGravable_S21C * Tasa_Calculo_XC
                    Else
                        ISPT_S21C = 0
                    End If
                Else
                    ISPT_S21C = 0
                End If
                '------------------------------------------------------------
                .Item("51B").Total = ISPT_0 + ISPT_S21C
                ' In a period flagged IsEspecial but not IsEspecial2, only 51B remains, and the
                ' ordinary tax concepts are cleared.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_RSA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 51C either from a captured amount or by applying the effective tax rate of a month's
    ''' salary to the PGR3 amount.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TasaXC As Double = 0
        Dim oISPT_S_MES As New CLS_IMPUESTOS

        Try
            Dim mConceptoUsar As CLS_CONCEPTO
            mConceptoUsar = mCONCEPTOS.Item("51C")

            ' With a capture, the first non-zero of Cap1, Cap2 and Cap3 is used, and zero when all
            ' three are zero.
            If mConceptoUsar.Capturado Then
                If mConceptoUsar.Cap1 <> 0 Then
                    mConceptoUsar.Total = mConceptoUsar.Cap1
                ElseIf mConceptoUsar.Cap2 <> 0 Then
                    mConceptoUsar.Total = mConceptoUsar.Cap2
                ElseIf mConceptoUsar.Cap3 <> 0 Then
                    mConceptoUsar.Total = mConceptoUsar.Cap3
                Else
                    mConceptoUsar.Total = 0
                End If
            Else
                Dim DiasDelMesPeriodo As Integer
                Dim SueldoDiario As Double
                Dim SueldoPeriodo As Double
                Dim PrimaVacacionales As Double
                Dim P51C_Calculo_ISPT_MES As Double
                Dim SueldoExcento As Double
                Dim P01_GrabableMes As Double

                'Datos
                DiasDelMesPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoDiario = mTRABAJADOR.SueldoDiario
                '------------------------------------------------------------------------------------------------------------------------------------------
                'Para obtener la tasa del ISPT
                SueldoPeriodo = SueldoDiario * DiasDelMesPeriodo
                oISPT_S_MES.CalculoReglamento113_(SueldoPeriodo)
                ' The effective rate is the total tax over the whole salary, not a marginal rate.
                ' For example, 300 * 31 = 9300, and a tax of 930 gives 0.10.
                TasaXC = oISPT_S_MES.ISPT / SueldoPeriodo
                '--------------------------------1.-utilizar el total de lo normal (impGravable)----------------------------------------------------
                '-------------Dias Vacacionales al Trabajador PGR3
                P01_GrabableMes = mCONCEPTOS.Item("PGR3").Total
                ' PGR3 is taxed at that flat rate.
                P51C_Calculo_ISPT_MES = P01_GrabableMes * TasaXC
                mConceptoUsar.Total = P51C_Calculo_ISPT_MES
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------
    '''PERCEPCIONES Y DEDUCCIONES

    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51D moves its Cap1 into 51B's total and zeroes 51D itself. Other routines
        ' that write 51B afterwards replace that value.
        Try
            Dim mCONCEPTO51 As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mCONCEPTO51.Capturado Then
                mCONCEPTOS("51B").Total = mCONCEPTO51.Cap1
                mCONCEPTO51.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51B's total with the first non-zero captured amount, without checking Capturado. If
    ''' all three are zero, the existing total stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured 51C uses Cap1 only, and zero otherwise. Cap2 and Cap3 are not consulted.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Without saldos, 51C keeps the total it had.
                If Not mSALDOS Is Nothing Then
                    Dim oSaldo As CLS_SALDOS
                    Dim mSaldoActualTotal As Double
                    For Each oSaldo In mSALDOS
                        If oSaldo.ClaveConcepto = "51C" Then
                            ' The balance after this period's discount decides how much is
                            ' charged.
                            mSaldoActualTotal = oSaldo.Saldo - oSaldo.Descuento
                            With mCONCEPTOS("51C")
                                ' The charge is the discount when balance remains, otherwise
                                ' whatever is left. For example, Saldo 500 with Descuento 200 adds
                                ' 200 and leaves 300, while Saldo 150 with Descuento 200 adds 150
                                ' and leaves 0. Several matching saldos add up in Total, but Saldo
                                ' keeps only the last one's remainder.
                                .Total += IIf(mSaldoActualTotal > 0, oSaldo.Descuento, oSaldo.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(mSaldoActualTotal > 0, mSaldoActualTotal, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
