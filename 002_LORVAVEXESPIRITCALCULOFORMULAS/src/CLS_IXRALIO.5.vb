' Computes a group of payroll concepts for one worker in one period by reading and writing entries
' of a shared concept collection keyed by code, such as "45", "PGR1", "IMP1", "CRED", "51" and
' "51A". The earnings methods set their own Total, Exento and Gravado. All of them except the
' incapacity subsidy add their taxed part into "PGR1". The three withholding variants (table
' lookup, projection by days, projection by remaining pay sequences) read "PGR1" as the taxable
' base, so they only see earnings whose methods ran before them. Each withholding variant writes
' "IMP1" and "CRED" and puts the net into "51" when positive or "51A" when negative, with captured
' values taking precedence. None of the functions assigns a return value; results exist only as
' changes to the collection, and an exception shows a message box and leaves whatever was already
' written.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pantry vouchers, capped at a monthly limit. The cap is applied to both captured and computed
    ''' amounts, and the exempt part can never exceed the cap.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------(45) VALES DESPENSA con TOPE ----
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mDiasaPagar As Integer
                        ' Days paid are current vigency, vacation and "DIASC" days less absences.
                        ' For example, 15 + 0 + 0 - 1 gives 14.
                        mDiasaPagar = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - .Item("DAUS").Total)
                        'Si se aplica con tope
                        Dim mImporte As Double
                        ' The cap base is the UMA daily value when the worker's Aplica_Uma is
                        ' exactly "SI". Any other value, including lowercase, uses the minimum
                        ' wage parameter.
                        Dim mTope As Double, mBase As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mValeDespensa As Double
                        Dim mDES As Double
                        ' Cap is base times 30.4, rounded to a whole number. For example, a base
                        ' of 100 gives a cap of 3040.
                        mTope = mBase * 30.4
                        mTope = Math.Round(mTope, 0)
                        ' A captured concept overrides the formula. A captured Cap1 of zero yields
                        ' zero rather than falling back to the computed amount.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                mValeDespensa = .Item("45").Cap1
                            Else
                                mValeDespensa = 0
                            End If
                        Else
                            ' Category "S" after trimming selects the ValesDespensaSp rate, and
                            ' every other category selects ValesDespensaCp.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                mDES = gPARAMS02.ValesDespensaSp
                            Else
                                mDES = gPARAMS02.ValesDespensaCp
                            End If

                            ' For example, a daily wage of 500 over 14 days at a rate of 0.1 gives
                            ' 700, which is below a cap of 3040 and so is kept.
                            mValeDespensa = mTRABAJADOR.SueldoDiario * mDiasaPagar * mDES
                        End If

                        If mValeDespensa > mTope Then
                            mValeDespensa = mTope
                        End If

                        ' Rounds half down: only a fraction strictly above 0.5 rounds up. So 750.6
                        ' becomes 751, while 750.5 becomes 750. For negative captured values, Fix
                        ' truncates toward zero.
                        If mValeDespensa - Fix(CDec(mValeDespensa)) > 0.5 Then
                            mValeDespensa = Fix(CDec(mValeDespensa)) + 1
                        Else
                            mValeDespensa = Fix(CDec(mValeDespensa))
                        End If
                        .Item("45").Total = mValeDespensa
                        ' The cap is an integer, so once capped and rounded the total never
                        ' exceeds it. The exempt amount therefore equals the total, and the taxed
                        ' amount added to "PGR1" below is zero, unless the total is negative.
                        mImporte = IIf(.Item("45").Total <= mTope, .Item("45").Total, mTope)
                        ' A negative total gives an exempt amount of zero. The whole negative
                        ' total then becomes taxed and lowers "PGR1".
                        mImporte = IIf(mImporte <= 0, 0, mImporte)
                        .Item("EX49").Total = mImporte
                        ' "EXEN" and "PGR1" are running sums shared across concepts, so they are
                        ' added to here, never assigned. Running this method twice for the same
                        ' worker doubles its contribution.
                        .Item("EXEN").Total += .Item("EX49").Total
                        'Gravado
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        ' Exento and Gravado mirror the split already pushed into "EX49" and
                        ' "PGR1", so the concept's own breakdown matches the shared totals.
                        .Item("45").Exento = mImporte
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are only shown, not rethrown, so a failure part way through can leave "EXEN"
            ' already increased while "PGR1" is not.
            MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The voucher complement is a purely manual amount that is fully taxed.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------(45A) COMPLEMENTO VALES DESPENSA ----
        Try
            With mCONCEPTOS
                ' Resetting to zero first means an uncaptured concept contributes nothing, even if
                ' Total held a value from an earlier pass.
                .Item("45A").Total = 0
                'Ajuste
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                End If
                ' The whole amount is added to the taxable base because the exempt part is fixed
                ' at zero below.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity subsidy. Nothing at all is computed while the Subsidio_Incap parameter is zero.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' The first nonzero capture decides the formula. Cap1 is a day count paid
                        ' at 0.4 of the daily wage, Cap2 is a day count at the full daily wage,
                        ' and Cap3 is a direct amount. For example, a wage of 500 with Cap1 = 10
                        ' gives 2000. If all three are zero, Total keeps whatever it already held.
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * (0.4) * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario) * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (mCONCEPTOS.Item("46").Cap3)
                        End If
                        ' A parameter value of 1 makes the whole subsidy taxed. Any other nonzero
                        ' value makes it entirely exempt. In neither case is "PGR1" updated here.
                        mCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total)
                        mCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0)
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net salary adjustment. The first nonzero capture becomes the amount, and the whole amount is
    ''' taxed.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------(50) AJUSTE SUELDOS NETOS ----
        Try
            With mCONCEPTOS
                ' Numeric captures are tested through Boolean conversion, so any nonzero value,
                ' including negatives, counts as present. If none is present, Total keeps its
                ' prior value, and that value is still added to "PGR1".
                If .Item("50").Cap1 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The full amount goes into the taxable base, which is consistent with the zero
                ' exemption set next.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement concept "56B" follows the same rule as "50": the first nonzero capture, fully
    ''' taxed and added to "PGR1".
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------(56B) Rembolso Infonavit ----
        Try
            With mCONCEPTOS
                ' Any nonzero Cap1, Cap2 or Cap3 wins in that order. Without one, the existing
                ' Total carries through to "PGR1".
                If .Item("56B").Cap1 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Estimates the extra tax caused by concepts "31" and "31A" when they are marked Reglamento
    ''' 86. It compares the tax on a monthly salary with the tax on that salary plus a prorated
    ''' share of the concept, and stores the scaled difference in "51B".
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objISPT As New CLS_IMPUESTOS
        Dim objISPTP As New CLS_IMPUESTOS
        Dim objISPTD As New CLS_IMPUESTOS
        Try
            'Variables Declarativas 
            Dim mDiasMes As Integer
            Dim mSalarioDiario As Double, sumPGR1 As Double
            With mCONCEPTOS
                mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' This figure is 30 times the daily wage, so it is a monthly amount despite the
                ' variable's name. It is the baseline fed to the tax routine.
                mSalarioDiario = mTRABAJADOR.SueldoDiario * 30
                Dim ubase_mes As Double
                Dim uSaldoMes As Double
                Dim ubase_dia As Double
                Dim uImpuesto As Double
                Dim sImpuesto As Double
                sumPGR1 = 0
                ' The baseline tax for the plain salary is computed once. It is reused as the
                ' subtrahend for both concepts below.
                objISPT.CalculoReglamento113_(mSalarioDiario)
                ' For "31", only the taxed part (Total less "EX31") is considered. For "31A",
                ' below, the full Total is used.
                If .Item("31").Reglamento = 86 Then
                    'Actualizando Saldos esctrcturales atraves del incremento del sueldo diario y su aumento de base de calculo para impuesto

                    'Sacando el Valor base por Dia por el sueldo
                    ubase_mes = .Item("31").Total - .Item("EX31").Total
                    ' Prorates the amount by 30.4/365. For example, an amount of 3650 gives 304,
                    ' which is added to the monthly salary before recalculating the tax.
                    ubase_dia = (ubase_mes / 365) * 30.4
                    uSaldoMes = mSalarioDiario + ubase_dia

                    'DEPARTAMENTO 86 CALCULA POR DIFERENCIA DE ISPT ESTIMADO VS ISPT BASE 
                    objISPTP.CalculoReglamento113_(uSaldoMes)
                    ' The tax increase caused by the prorated slice is divided by that slice to
                    ' get a rate, then applied to the whole amount. For example, an increase of 60
                    ' on 304 gives about 0.197, and 3650 times that is about 720.
                    uImpuesto = objISPTP.ISPT - objISPT.ISPT
                    If ubase_dia <> 0 Then
                        ' The zero check avoids dividing by zero when the concept amount is zero.
                        sImpuesto = uImpuesto / ubase_dia
                        sumPGR1 += (ubase_mes * sImpuesto)
                    Else
                        sumPGR1 += 0
                    End If
                Else
                    sumPGR1 += 0
                End If
                '_______
                If .Item("31A").Reglamento = 86 Then
                    'Actualizando Saldos esctrcturales atraves del incremento del sueldo diario y su aumento de base de calculo para impuesto

                    'Sacando el Valor base por Dia por el sueldo

                    ubase_mes = .Item("31A").Total
                    ' The same proration as above. objISPTP is recalculated here, so the "31"
                    ' result does not leak into this difference.
                    ubase_dia = (ubase_mes / 365) * 30.4
                    uSaldoMes = mSalarioDiario + ubase_dia
                    objISPTP.CalculoReglamento113_(uSaldoMes)
                    'Variacion de ISPT Retenido
                    uImpuesto = objISPTP.ISPT - objISPT.ISPT


                    If ubase_dia <> 0 Then
                        sImpuesto = uImpuesto / ubase_dia
                        sumPGR1 += (ubase_mes * sImpuesto)
                    Else
                        sumPGR1 += 0
                    End If
                Else
                    sumPGR1 += 0
                End If
                ' Assigned, not added. When neither concept is marked 86, "51B" is set to zero.
                .Item("51B").Total = sumPGR1
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Withholding taken straight from the period's tax and subsidy tables, using this period's
    ''' "PGR1" with no projection or monthly accumulation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Variables Impuestos
        Dim ImpMensual As Double
        Dim SubMensual As Double
        Dim uPeriodo As CLS_PERIODO
        Dim mISPT As Double
        Dim mBASE_IMSS As Double
        Try

            With mCONCEPTOS
                uPeriodo = mPERIODO
                ' "PGR1" must already hold every taxed earning for the period, so this method has
                ' to run after the earnings methods.
                mBASE_IMSS = .Item("PGR1").Total
                ImpMensual = 0 : SubMensual = 0
                ' A base of zero or less leaves both tax and subsidy at zero, which makes the net
                ' zero.
                If mBASE_IMSS > 0 Then
                    ImpMensual = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_IMSS)
                    SubMensual = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_IMSS)
                End If


                'Tablas Operativas
                .Item("IMP1").Total = ImpMensual
                .Item("CRED").Total = SubMensual
                ' A positive net goes to "51" and a negative net goes to "51A", where it is stored
                ' as a negative number. A net of exactly zero writes neither, so both keep their
                ' previous values.
                mISPT = .Item("IMP1").Total - .Item("CRED").Total 'Impuesto del neto  
                If mISPT > 0 Then
                    .Item("51").Total = mISPT
                    .Item("51A").Total = 0
                ElseIf mISPT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISPT
                End If
                'Cargue forzado
                If .Item("51").Capturado Then
                    ' A captured "51" clears "51A" and takes the first nonzero capture. If all
                    ' captures are zero, the computed "51" stays.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' Checked after "51", so when both are captured "51A" wins and "51" ends at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                End If

                'FIN : Manualmente.------------------------------------------
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholding projected from days. Outside month end, the period base is scaled up to
    ''' DiasProyecta days and the resulting tax is scaled back down. At month end, the accumulated
    ''' month base is taxed and tax already withheld this month is subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Variables de Calculo
        Dim acum_pgr1_bases_periodos As Double                 'Se acumulan nada mas de los meses pasados
        Dim mRETEN_MENSUAL As Double, mRETEN_ACTUAL As Double

        Dim objImpuestos As CLS_TABLAS_IMPUESTOS
        Dim objImpuestos2 As CLS_TABLAS_IMPUESTOS
        Dim objImpuestos3 As CLS_TABLAS_IMPUESTOS
        Dim mCuotaFija As Double, mLIMITEINF As Double
        Dim mPorExe As Double
        Dim mDiasaPagar As Double

        Try
            ' DiasProyecta is the projection span. The divisions below assume it is nonzero.
            mDiasaPagar = gPARAMS02.DiasProyecta

            With mCONCEPTOS
                'Dias para proyectar impuestos
                Dim m_dias_del00 As Double, m_dias_delMM As Double, _
                    m_dias_proyecta_del_00 As Double

                ' Days in the current period, including pending, vacation, "DIASC" and "SEPD"
                ' days.
                m_dias_del00 = (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + _
                                .Item("DIASC").Total + .Item("SEPD").Total)

                ' Days already accumulated this month from earlier periods. They are used only to
                ' rescale a negative "51A" at month end.
                m_dias_delMM = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + _
                                mANUALES.Item("DVAC").AcumuladoMensual)

                m_dias_proyecta_del_00 = m_dias_del00 + m_dias_delMM

                ' This check uses the computed "PGR1", so a captured "PGR1" takes effect only when
                ' the computed base is already positive.
                If (.Item("PGR1").Total > 0) Then
                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the month's accumulated "PGR1" plus this
                        ' period, with no day scaling. A period with zero days gives a base of
                        ' zero.
                        acum_pgr1_bases_periodos = IIf((m_dias_del00 > 0), (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total), 0)
                    Else
                        ' For example, a previous base of 0 plus a current base of 7500 over 15
                        ' days, with DiasProyecta = 30, projects to 15000.
                        acum_pgr1_bases_periodos = IIf((m_dias_del00 > 0), ((mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / m_dias_del00 * mDiasaPagar), 0)
                    End If

                    ' A capture replaces both the period "PGR1" and the projected base, so it is
                    ' taxed as is, without day scaling.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        acum_pgr1_bases_periodos = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        acum_pgr1_bases_periodos = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        acum_pgr1_bases_periodos = .Item("PGR1").Total
                    End If

                    'Proyecta ISPT sobre la base mensual
                    objImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(acum_pgr1_bases_periodos)
                    objImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(acum_pgr1_bases_periodos)
                    objImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(acum_pgr1_bases_periodos)


                    ' Tax from table 113 is (base - lower limit) * excess% + fixed fee. For
                    ' example, (15000 - 10000) * 0.20 + 500 = 1500.
                    mLIMITEINF = objImpuestos.LimiteInferior
                    mCuotaFija = objImpuestos.CuotaFija
                    mPorExe = objImpuestos.Excedente / 100
                    mRETEN_MENSUAL = ((acum_pgr1_bases_periodos - mLIMITEINF) * mPorExe) + mCuotaFija
                    ' At month end the tax already withheld this month is subtracted. Otherwise
                    ' the projected tax is scaled back to the period's days: 1500 / 30 * 15 = 750.
                    If mPERIODO.IsMesFin Then
                        mRETEN_MENSUAL = mRETEN_MENSUAL - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        mRETEN_MENSUAL = (mRETEN_MENSUAL / mDiasaPagar) * m_dias_del00
                    End If

                    .Item("IMP1").Total = mRETEN_MENSUAL
                    'Manualmente.------------------------------------------
                    'Cargue forzado
                    If .Item("IMP1").Capturado Then

                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    ' "SUBS" is always zeroed here, so only "CRED" reduces the tax in this
                    ' variant.
                    .Item("SUBS").Total = 0
                    'Menos Subsidio proyectado para el mes
                    mRETEN_MENSUAL = objImpuestos3.CuotaFija
                    ' The credit is table 115's fixed fee, adjusted the same way as the tax:
                    ' reduced by the credit accumulated this month at month end, or else prorated
                    ' by days.
                    If mPERIODO.IsMesFin Then
                        mRETEN_MENSUAL = mRETEN_MENSUAL - mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        mRETEN_MENSUAL = (mRETEN_MENSUAL / mDiasaPagar) * m_dias_del00
                    End If

                    .Item("CRED").Total = mRETEN_MENSUAL
                    ' Unlike "IMP1", the credit's captures apply without checking Capturado. Any
                    ' nonzero capture replaces the computed credit.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If
                Else
                    ' Without a positive base, tax, subsidy and credit are all zeroed, so the net
                    ' below is zero.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                'Preguntamos por el total
                mRETEN_ACTUAL = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total) 'Impuesto del neto  
                ' A net of exactly zero leaves "51" and "51A" untouched.
                If mRETEN_ACTUAL > 0 Then
                    .Item("51").Total = mRETEN_ACTUAL
                    .Item("51A").Total = 0
                ElseIf mRETEN_ACTUAL < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRETEN_ACTUAL
                End If
                ' At month end, a negative balance is rescaled by total days over DiasProyecta.
                ' For example, -300 with 15 total days and 30 projected days becomes -150.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total / mDiasaPagar) * m_dias_proyecta_del_00
                End If
                'Cargue forzado
                If .Item("51").Capturado Then

                    ' The same override rules as the table variant apply: a captured "51" clears
                    ' "51A", and a captured "51A", checked later, clears "51".
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
                'FIN : Manualmente.------------------------------------------
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholding projected by pay sequences. It assumes the current period repeats for every
    ''' remaining sequence of the month, taxes that monthly total, subtracts what was already
    ''' withheld, and spreads the rest evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Variables de Calculo
        Dim msecuencias As Integer
        Dim mRETEN_MENSUAL As Double, mRETEN_ACTUAL As Double
        Dim mAcumuladoBase As Double
        Dim objImpuestos As CLS_TABLAS_IMPUESTOS
        Dim objImpuestos2 As CLS_TABLAS_IMPUESTOS
        Dim objImpuestos3 As CLS_TABLAS_IMPUESTOS
        Dim mCuotaFija As Double, mLIMITEINF As Double
        Dim mPorExe As Double

        Try
            With mPERIODO
                ' Remaining sequences include the current one. For example, 4 per month at
                ' sequence 2 gives 3. Out-of-range values are forced to at least 1, which keeps
                ' the divisions below safe.
                msecuencias = (.SecuenciasMes - .SecuenciaActual) + 1
                If msecuencias <= 0 Then
                    msecuencias = 1
                End If
                ' A captured "PGR1" takes Cap1 alone as the whole monthly base, without
                ' multiplying or adding the accumulated amount. A Cap1 of zero makes the base zero
                ' and triggers the zeroing branch.
                If mCONCEPTOS.Item("PGR1").Capturado Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    mAcumuladoBase = mCONCEPTOS.Item("PGR1").Total
                Else
                    ' For example, a current base of 5000 times 3 sequences, plus 5000 already
                    ' accumulated, gives 20000.
                    mAcumuladoBase = (mCONCEPTOS.Item("PGR1").Total * msecuencias) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                If (mCONCEPTOS.Item("PGR1").Total > 0) Then

                    'Verificamos la tabla de impuestos
                    objImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mAcumuladoBase)
                    objImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mAcumuladoBase)
                    objImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mAcumuladoBase)

                    ' A captured "IMP1" uses Cap1 directly, but it is still divided by the
                    ' remaining sequences below.
                    If mCONCEPTOS.Item("IMP1").Capturado Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    Else
                        mLIMITEINF = objImpuestos.LimiteInferior
                        mCuotaFija = objImpuestos.CuotaFija
                        mPorExe = objImpuestos.Excedente / 100
                        mRETEN_MENSUAL = ((mAcumuladoBase - mLIMITEINF) * mPorExe) + mCuotaFija
                        ' Subtracting the tax accumulated this month turns the monthly tax into
                        ' what is still owed.
                        mCONCEPTOS.Item("IMP1").Total = mRETEN_MENSUAL - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If mCONCEPTOS.Item("CRED").Capturado Then
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                    Else
                        mCuotaFija = objImpuestos3.CuotaFija
                        ' The credit is table 115's fixed fee less the credit accumulated this
                        ' month, following the same rule as the tax.
                        mCONCEPTOS.Item("CRED").Total = mCuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Spreads the outstanding amounts evenly. For example, a tax of 2000 minus 500
                    ' already withheld gives 1500, and 1500 / 3 = 500 this period.
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / msecuencias

                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / msecuencias

                Else
                    'Porque no gana Bruto
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                    mCONCEPTOS.Item("SUBS").Total = 0
                End If

                'Preguntamos por el total
                mRETEN_ACTUAL = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total 'Impuesto del neto  
                ' "SUBS" is not part of this net. A net of exactly zero leaves "51" and "51A" as
                ' they were.
                If mRETEN_ACTUAL > 0 Then
                    mCONCEPTOS.Item("51").Total = mRETEN_ACTUAL
                    mCONCEPTOS.Item("51A").Total = 0
                ElseIf mRETEN_ACTUAL < 0 Then
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = mRETEN_ACTUAL
                End If

                'Cargue forzado
                If mCONCEPTOS.Item("51").Capturado Then
                    ' The first nonzero capture wins, and "51A" is cleared even when every capture
                    ' is zero.
                    If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                    ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                    End If
                    mCONCEPTOS.Item("51A").Total = 0
                End If

                ' Runs after the "51" override, so a captured "51A" prevails and "51" ends at
                ' zero.
                If mCONCEPTOS.Item("51A").Capturado Then
                    If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                    ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                    ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                    End If

                    mCONCEPTOS.Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
