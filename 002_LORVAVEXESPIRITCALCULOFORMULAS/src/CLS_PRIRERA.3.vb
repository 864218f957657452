' Computes one worker's payroll withholdings and deductions for one period, writing each result
' into the Total of a concept keyed by a code such as "IMP1", "CRED", "51", "51A", "51B", "52" or
' "54". Each method reads this period's concepts, the month's accumulated amounts from the annual
' collection and attributes of the period, then overwrites totals in place; a concept flagged
' Capturado takes its manual Cap1 to Cap3 values over the computed one. Several methods read
' concepts that other calculations must already have filled: the tax methods read "PGR1", the
' rule-86 method reads "30", "21", "29", "51B" and "51D", and the fund method reads "42". Errors
' are shown in a message box and swallowed, so totals written before the failure remain.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports VA = LORVAVEX.ESPIRIT.MOD_ALIAS

Partial Public Class CLS_PRIRERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Spreads the month's tax and subsidy over its pay sequences. It builds a monthly taxable base
    ''' from current, accumulated and projected pay and looks up brackets by that base. Mid-month,
    ''' the current period is charged a share in proportion to its days; at month end it is charged
    ''' what remains unwithheld. The net of IMP1 minus CRED goes to 51 when tax is owed or to 51A
    ''' when subsidy is due.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vMesesFaltantes As Double
            Dim vDiasAPagarTotal As Double
            Dim vDiasPorSemana As Integer
            Dim vDAPMes As Double
            Dim vTotalDiasMes As Integer
            Dim vTotalBaseGravable As Double
            Dim vBruto As Double
            Dim vTota52 As Integer
            Dim vISPTAnual As Double
            Dim vTarifaISPT As CLS_TABLAS_IMPUESTOS
            Dim vTarifaISPTAnual As CLS_TABLAS_IMPUESTOS
            Dim vTarifaSUBS As CLS_TABLAS_IMPUESTOS
            Dim vLimiteInferior As Double
            Dim vCuotaFija As Double
            Dim vExcedente As Double
            Dim vCreditoAplicado As Double

            ' Counts the sequences left in the month, including the current one. Example:
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. A zero or negative count is forced to
            ' 1, so vDAPMes is never zero outside month end.
            vMesesFaltantes = mP.SecuenciasMes - mP.SecuenciaActual + 1
            Dim vSeguro As Boolean = vMesesFaltantes <= 0
            If vSeguro Then vMesesFaltantes = 1

            ' Every category other than SEMANAL, not only QUINCENAL, counts 15 days per sequence
            ' here.
            vDiasPorSemana = IIf(mP.Categoria = "SEMANAL", 7, 15)

            ' Gives the days still to be paid after this period, used to project future salary
            ' into the base. With 3 weekly sequences left, 3*7 = 21, and subtracting the current 7
            ' leaves 14. Nothing is projected at month end.
            vDiasAPagarTotal = IIf(mP.IsMesFin, 0, vMesesFaltantes * vDiasPorSemana)
            vSeguro = vDiasAPagarTotal > 0
            If vSeguro Then vDiasAPagarTotal -= vDiasPorSemana

            ' Gives the days from the current sequence to month end, current included (21 in the
            ' example above), and serves as the proration divisor. It is zero only at month end,
            ' where no branch divides by it.
            vDAPMes = IIf(mP.IsMesFin, 0, vMesesFaltantes * vDiasPorSemana)

            ' Gives the total days in the month's sequences; 4 weekly sequences give 28. It is
            ' used at month end to prorate 51A.
            vTota52 = mP.SecuenciasMes * vDiasPorSemana

            ' vBruto sums this period's day concepts, and vTotalDiasMes adds the month's
            ' accumulated ones. When both add to zero, tax and subsidy are forced to zero below.
            vBruto = mC("DVIG").Total + mC("SEPD").Total + mC("DVAC").Total
            vTotalDiasMes = vBruto + mA("DVIG").AcumuladoMensual + mA("SEPD").AcumuladoMensual + mA("DVAC").AcumuladoMensual

            ' A captured PGR1 replaces both the concept total and the base with Cap1. Otherwise
            ' the base is this period's PGR1, plus the month's accumulated PGR1, plus the daily
            ' salary times the projected remaining days.
            If mC("PGR1").Capturado Then
                mC("PGR1").Total = mC("PGR1").Cap1
                vTotalBaseGravable = mC("PGR1").Total
            Else
                vTotalBaseGravable = mC("PGR1").Total + mA("PGR1").AcumuladoMensual + mT.SueldoDiario * vDiasAPagarTotal
            End If

            ' Tests this period's PGR1 total rather than the monthly base. With no taxable pay
            ' this period, the else branch zeroes both IMP1 and CRED.
            If mC("PGR1").Total > 0 Then

                ' Looks up the tax and subsidy brackets from the monthly base, not from this
                ' period's pay alone.
                vTarifaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vTotalBaseGravable)
                vTarifaISPTAnual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vTotalBaseGravable)
                vTarifaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vTotalBaseGravable)

                'Calculos para Impuesto
                If mC("IMP1").Capturado Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                Else
                    ' Applies the bracket formula (base - lower limit) * marginal percent + fixed
                    ' fee. Example: base 5000, limit 4000, 10 percent and fee 150 give 1000*0.10 +
                    ' 150 = 250 for the month.
                    vLimiteInferior = vTarifaISPT.LimiteInferior
                    vCuotaFija = vTarifaISPT.CuotaFija
                    vExcedente = vTarifaISPT.Excedente / 100
                    vISPTAnual = (vTotalBaseGravable - vLimiteInferior) * vExcedente + vCuotaFija

                    ' At month end the period takes the monthly tax minus what was already
                    ' withheld this month. Before month end, weekly periods prorate the still
                    ' unwithheld tax by this period's days over the days left: (600 - 200) / 21 *
                    ' 7 = 133.33. Categories other than SEMANAL and QUINCENAL leave IMP1
                    ' unchanged.
                    If mP.Categoria = "SEMANAL" Then
                        If mP.IsMesFin Then
                            If vTotalDiasMes + vBruto = 0 Then
                                mC("IMP1").Total = 0
                            Else
                                mC("IMP1").Total = vISPTAnual - mA("IMP1").AcumuladoMensual
                            End If
                        Else
                            If vTotalDiasMes + vBruto = 0 Then
                                mC("IMP1").Total = 0
                            Else
                                mC("IMP1").Total = (vISPTAnual - mA("IMP1").AcumuladoMensual) / vDAPMes * vBruto
                            End If
                        End If
                    End If

                    ' Mid-month quincenal periods prorate the whole monthly tax as ISPT / vDAPMes
                    ' * vBruto, without subtracting IMP1 already withheld. At month end the
                    ' accumulated IMP1 is subtracted, as in the weekly branch.
                    If mP.Categoria = "QUINCENAL" Then
                        If mP.IsMesFin Then
                            If vTotalDiasMes + vBruto = 0 Then
                                mC("IMP1").Total = 0
                            Else
                                mC("IMP1").Total = vISPTAnual - mA("IMP1").AcumuladoMensual
                            End If
                        Else
                            If vTotalDiasMes + vBruto = 0 Then
                                mC("IMP1").Total = 0
                            Else
                                mC("IMP1").Total = vISPTAnual / vDAPMes * vBruto
                            End If
                        End If
                    End If

                End If

                'Calculos para Credito al Salario
                If mC("CRED").Capturado Then
                    mC("CRED").Total = mC("CRED").Cap1
                Else
                    ' The subsidy is the fixed amount of its bracket. It follows the same split as
                    ' the tax: the remainder at month end, a prorated share before it.
                    vCreditoAplicado = vTarifaSUBS.CuotaFija
                    If vCreditoAplicado > 0 Then
                        If mP.Categoria = "SEMANAL" Then
                            If mP.IsMesFin Then
                                If vTotalDiasMes + vBruto = 0 Then
                                    mC("CRED").Total = 0
                                Else
                                    mC("CRED").Total = vCreditoAplicado - mA("CRED").AcumuladoMensual
                                End If
                            Else
                                If vTotalDiasMes + vBruto = 0 Then
                                    mC("CRED").Total = 0
                                Else
                                    mC("CRED").Total = (vCreditoAplicado - mA("CRED").AcumuladoMensual) / vDAPMes * vBruto
                                End If
                            End If
                        End If

                        If mP.Categoria = "QUINCENAL" Then
                            If mP.IsMesFin Then
                                If vTotalDiasMes + vBruto = 0 Then
                                    mC("CRED").Total = 0
                                Else
                                    mC("CRED").Total = vCreditoAplicado - mA("CRED").AcumuladoMensual
                                End If
                            Else
                                If vTotalDiasMes + vBruto = 0 Then
                                    mC("CRED").Total = 0
                                Else
                                    mC("CRED").Total = vCreditoAplicado / vDAPMes * vBruto
                                End If
                            End If
                        End If
                    Else
                        ' When the bracket grants no subsidy, any subsidy already granted this
                        ' month is reversed by a negative CRED of the same size.
                        mC("CRED").Total = 0
                        If mA("CRED").AcumuladoMensual > 0 Then
                            mC("CRED").Total = mA("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If

            'Comparación para ISR - Credito al Salario
            Dim vResultado As Double = mC("IMP1").Total - mC("CRED").Total
            If vResultado > 0 Then
                mC("51").Total = vResultado
                mC("51A").Total = 0
            ElseIf vResultado < 0 Then
                mC("51").Total = 0
                mC("51A").Total = vResultado
            End If

            ' Before month end, subsidy above the tax is not paid out. Both results are cleared
            ' and CRED is lowered to IMP1, so the period nets to zero.
            If (Not mP.IsMesFin) And mC("51A").Total <> 0 Then
                mC("51").Total = 0
                mC("51A").Total = 0
                mC("CRED").Total = mC("IMP1").Total
            End If

            ' At month end a negative 51A is scaled by the days worked over the month's days,
            ' where days worked are accumulated DVIG and SEPD plus this period's vBruto. Example:
            ' -280 / 28 * (14 + 7) = -210.
            If mP.IsMesFin And mC("51A").Total < 0 Then
                mC("51A").Total = mC("51A").Total / vTota52 * (mA("DVIG").AcumuladoMensual + mA("SEPD").AcumuladoMensual + vBruto)
            End If

            ' Captured values override the computed ones: the first non-zero of Cap1, Cap2 and
            ' Cap3 wins, and if all three are zero the computed total stays. 51A is checked last,
            ' so when both concepts are captured 51A is kept and 51 is zeroed.
            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If

                mC("51A").Total = 0
            End If

            If mC("51A").Capturado Then
                If mC("51A").Cap1 <> 0 Then
                    mC("51A").Total = mC("51A").Cap1
                ElseIf mC("51A").Cap2 <> 0 Then
                    mC("51A").Total = mC("51A").Cap2
                ElseIf mC("51A").Cap3 <> 0 Then
                    mC("51A").Total = mC("51A").Cap3
                End If
                mC("51").Total = 0
            End If

        Catch ex As Exception
            ' Any failure is reported with the worker's key and swallowed, leaving the totals
            ' written so far in place.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes tax and subsidy straight from the period's named table, using only this period's PGR1,
    ''' with no monthly accumulation or proration. A zero or negative base gives zero for both.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim vBase As Double = mC("PGR1").Total
            Dim vISPT As Double = 0
            Dim vSUBS As Double = 0

            If vBase > 0 Then
                vISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBase)
                vSUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBase)
            End If

            mC("IMP1").Total = vISPT
            mC("CRED").Total = vSUBS

            ' Splits the net as the projected method does: a positive net goes to 51, a negative
            ' net to 51A, and zero leaves both untouched.
            Dim vResultado As Double = mC("IMP1").Total - mC("CRED").Total

            If vResultado > 0 Then
                mC("51").Total = vResultado
                mC("51A").Total = 0
            ElseIf vResultado < 0 Then
                mC("51").Total = 0
                mC("51A").Total = vResultado
            End If

            ' Here the counterpart is cleared before the capture is applied. Because 51A is
            ' handled last, capturing both keeps 51A and zeroes 51.
            If mC("51").Capturado Then
                mC("51A").Total = 0
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If

            End If

            If mC("51A").Capturado Then
                mC("51").Total = 0
                If mC("51A").Cap1 <> 0 Then
                    mC("51A").Total = mC("51A").Cap1
                ElseIf mC("51A").Cap2 <> 0 Then
                    mC("51A").Total = mC("51A").Cap2
                ElseIf mC("51A").Cap3 <> 0 Then
                    mC("51A").Total = mC("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1; otherwise its Total keeps whatever it already held. Exento and
    ''' Gravado are zeroed in either case.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51B").Capturado Then
                mC("51B").Total = mC("51B").Cap1
            End If
            mC("51B").Exento = 0
            mC("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 51B: Cap1 replaces the total only when captured, and Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("51C").Capturado Then
                mC("51C").Total = mC("51C").Cap1
            End If
            mC("51C").Exento = 0
            mC("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture-then-clear pattern for 51D. Cap3 plays no part here, unlike in the
    ''' 51D adjustment method below.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("51D").Capturado Then
                mC("51D").Total = mC("51D").Cap1
            End If

            mC("51D").Exento = 0
            mC("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the extra tax that annual payments add under rule 86, using a 30-day month. Tax is
    ''' computed on 30 days of salary, and again with 30/365 of an annual payment added. The
    ''' difference, divided by that added share, becomes an effective rate applied to the whole
    ''' payment. Concepts 30, 21 and 29 each add a component, and the sum goes to 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCALCULO As New CLS_IMPUESTOS 'Calcula Proyectado Anual Normal.
        Dim vCALCULOADIC_A As New CLS_IMPUESTOS  'Calcula Proyectado Anual Adicionales sin 51B,30%,EX30.
        Dim vCALCULOADIC_B As New CLS_IMPUESTOS  'Calcula Proyectado Anual Adicionales SI 51B,30%,EX30.
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim vDiasMes As Integer
            Dim vProyectadoNormal As Double
            Dim vProyectado30 As Double
            Dim vProyectadoTotal30 As Double
            Dim v30 As Double
            Dim v30sinEx As Double
            Dim vISR30E As Double
            Dim vBaseGravable30E As Double
            Dim vProyectado21 As Double
            Dim vProyectadoTotal21 As Double
            Dim v21 As Double
            Dim v29 As Double
            Dim v21sinExTotal As Double
            Dim vISR21E As Double
            Dim vBaseGravable21E As Double

            vDiasMes = 30

            ' Computes the baseline tax for a normal month; every component below is measured
            ' against this same vCALCULO.ISPT.
            vProyectadoNormal = mTRABAJADOR.SueldoDiario * vDiasMes
            vCALCULO.CalculoReglamento113_(vProyectadoNormal)  'ISR SIN 30%,51B,EX30%

            If mC("30").Reglamento = 86 Then

                ' A captured 51B supplies the 30 component directly. A captured 51D supplies it
                ' only when its Cap3 is 1; any other Cap3 leaves the 30 component at zero.
                If mC("51B").Capturado Then
                    v30 = mC("51B").Cap1
                Else
                    If mC("51D").Capturado Then
                        If mC("51D").Cap3 = 1 Then
                            v30 = mC("51D").Cap1
                        End If
                    Else
                        ' Example: 30 minus EX30 = 7300 gives 7300/365*30 = 600 projected. If tax
                        ' on 9000+600 exceeds tax on 9000 by 60, the rate is 60/600 = 0.1 and v30
                        ' = 7300*0.1 = 730.
                        v30sinEx = mC("30").Total - mC("EX30").Total
                        vProyectado30 = (v30sinEx / 365) * vDiasMes
                        vProyectadoTotal30 = vProyectadoNormal + vProyectado30
                        vCALCULOADIC_B.CalculoReglamento113_(vProyectadoTotal30)
                        vISR30E = vCALCULOADIC_B.ISPT - vCALCULO.ISPT
                        If vProyectado30 <> 0 Then
                            vBaseGravable30E = vISR30E / vProyectado30
                            v30 = v30sinEx * vBaseGravable30E
                        Else
                            v30 = 0
                        End If

                    End If
                End If

            Else
                v30 = 0
            End If

            If mC("21").Reglamento = 86 Then
                ' 21 uses only its non-exempt part, while 29 below uses its full total with no
                ' exemption subtracted. Both share one calculator and one set of working
                ' variables, so the 29 block recomputes each of them before use.
                v21sinExTotal = mC("21").Total - mC("EX21").Total
                vProyectado21 = (v21sinExTotal / 365) * vDiasMes
                vProyectadoTotal21 = vProyectadoNormal + vProyectado21
                vCALCULOADIC_A.CalculoReglamento113_(vProyectadoTotal21)
                vISR21E = vCALCULOADIC_A.ISPT - vCALCULO.ISPT
                If vProyectado21 <> 0 Then
                    vBaseGravable21E = vISR21E / vProyectado21
                    v21 = v21sinExTotal * vBaseGravable21E
                Else
                    v21 = 0
                End If
            Else
                v21 = 0
            End If

            If mC("29").Reglamento = 86 Then
                v21sinExTotal = mC("29").Total
                vProyectado21 = (v21sinExTotal / 365) * vDiasMes
                vProyectadoTotal21 = vProyectadoNormal + vProyectado21
                vCALCULOADIC_A.CalculoReglamento113_(vProyectadoTotal21)
                vISR21E = vCALCULOADIC_A.ISPT - vCALCULO.ISPT
                If vProyectado21 <> 0 Then
                    vBaseGravable21E = vISR21E / vProyectado21
                    v29 = v21sinExTotal * vBaseGravable21E
                Else
                    v29 = 0
                End If
            Else
                v29 = 0
            End If

            ' A captured 51B keeps Cap1; otherwise the three components are summed and floored at
            ' zero.
            If mC("51B").Capturado Then
                mC("51B").Total = mC("51B").Cap1
            Else
                mC("51B").Total = v30 + v21 + v29

                If mC("51B").Total < 0 Then
                    mC("51B").Total = 0
                End If

            End If

            ' Periods marked IsEspecial but not IsEspecial2 have 51, 51A, IMP1 and CRED cleared.
            ' This overrides those results only if the regular tax method has already run for the
            ' period.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mC("51A").Total = 0
                mC("51").Total = 0
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only when 51D is captured: a Cap3 of 0 takes Cap1 as the total, and any other Cap3 sets
    ''' a fixed 0.01.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51D")

            If mC.Capturado Then
                If mC.Cap3 = 0 Then mC.Total = mC.Cap1 Else mC.Total = 0.01
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the employer social-security charge 52, and its IVT-plus-CVT portion 52A, unless 52
    ''' was captured. The inputs are the worker's integrated salary, the rate row in force at the
    ''' period's end and a day count for each branch.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vSalMin As Double = gPARAMS02.SalarioMinimoDf
            Dim VSMMeses As Double = GetSalarioMinimo_(mT, mP)
            Dim vtdm As Integer
            Dim vDIAS As Integer
            Dim vDiasDesc As Integer
            Dim vt52 As Integer
            Dim vtdp As Integer
            Dim vTDIAS As Integer
            Dim vxg As Integer
            Dim vDiasCPT As Integer
            Dim vDiasPDT As Integer
            Dim vDiasCRPT As Integer
            Dim vDiasIVT As Integer
            Dim vDiasCVT As Integer


            ' Gives the number of days in the month of the period's start date; it is used only
            ' for the extra-day check on 31-day months.
            vtdm = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            vDIAS = mA("DAUS").AcumuladoMensual
            vDIAS -= mA("DINCAP").AcumuladoMensual + mA("DIASM").AcumuladoMensual + mA("DIAST").AcumuladoMensual
            If vDiasDesc >= 7 Then
                vDIAS -= 7
            Else
                vDIAS = 0
            End If

            vtdp = mC("DAUS").Total
            vtdp -= mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total
            vTDIAS = vDIAS + vtdp
            vTDIAS = IIf(vTDIAS < 0, 0, vTDIAS)

            ' Counts the days paid this period. One extra day is added in 31-day months at month
            ' end, for Q or M categories, when the worker's factor is C and PagoConfianza is on.
            vt52 = mC("DVIG").Total + mC("DPEND").Total
            vxg = 0
            If vtdm = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then vxg = 1


            Dim vcFA As CLS_CONCEPTO = mCONCEPTOS("52")
            vt52 += vxg

            ' Gives the day count for each branch. All of them subtract incapacity and absence
            ' days, IVT and CVT also subtract vtdp, and negatives are floored at zero below.
            vDiasCPT = vt52 - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            vDiasPDT = vt52 - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            vDiasCRPT = vt52 - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            vDiasIVT = vt52 - vtdp - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            vDiasCVT = vt52 - vtdp - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            vDiasCPT = IIf(vDiasCPT < 0, 0, vDiasCPT)
            vDiasPDT = IIf(vDiasPDT < 0, 0, vDiasPDT)
            vDiasCRPT = IIf(vDiasCRPT < 0, 0, vDiasCRPT)
            vDiasIVT = IIf(vDiasIVT < 0, 0, vDiasIVT)
            vDiasCVT = IIf(vDiasCVT < 0, 0, vDiasCVT)

            ' For a capture, the first non-zero Cap wins, and only a Cap1 value is also added to
            ' DNOM. If every Cap is zero, 52 becomes 0.
            If vcFA.Capturado Then
                If vcFA.Cap1 <> 0 Then
                    vcFA.Total = vcFA.Cap1
                    mCONCEPTOS("DNOM").Total += vcFA.Cap1
                ElseIf vcFA.Cap2 <> 0 Then
                    vcFA.Total = vcFA.Cap2
                ElseIf vcFA.Cap3 <> 0 Then
                    vcFA.Total = vcFA.Cap3
                Else
                    vcFA.Total = 0
                End If
            Else
                ' No charge is computed for a daily salary below 1.0452 times the minimum wage.
                If mT.SueldoDiario < vSalMin * 1.0452 Then
                    mC("52").Total = 0
                Else
                    Dim vAguinaldos As Double
                    Dim vIPV As Double
                    Dim vcpt As Double
                    Dim vpdt As Double
                    Dim vcrpt As Double
                    Dim vivt As Double
                    Dim vcvt As Double
                    Dim vCVST As Integer
                    Dim vIVST As Integer
                    Dim vSBC As Double
                    Dim vDatosPorcent() As DataRow
                    Dim vRow As DataRow


                    ''''''''' CALCULOS DE LAS VARIABLES NECESARIAS PARA EL CONCEPTO DE 52
                    vAguinaldos = ((mC("DVAC").Total * mC("21").Total) + mC("30").Total) / 365
                    vIPV = (mC("10").Total + mC("19").Total + mC("18").Total + mC("17").Total + mC("45").Total) / vt52
                    vSBC = mT.SueldoIntegrado

                    ' Takes the newest row dated no later than the period's final date. With no
                    ' row every rate stays zero, so 52 computes as zero.
                    vDatosPorcent = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mP.FechaFinal & "'", "FECHA DESC")
                    If vDatosPorcent.Length > 0 Then
                        vRow = vDatosPorcent(0)
                        vcpt = IIf(Not IsDBNull(vRow("cpt")), vRow("cpt"), 0)
                        vpdt = IIf(Not IsDBNull(vRow("pdt")), vRow("pdt"), 0)
                        vcrpt = IIf(Not IsDBNull(vRow("crpt")), vRow("crpt"), 0)
                        vivt = IIf(Not IsDBNull(vRow("ivt")), vRow("ivt"), 0)
                        vcvt = IIf(Not IsDBNull(vRow("cvt")), vRow("cvt"), 0)
                        vCVST = IIf(Not IsDBNull(vRow("cvst")), vRow("cvst"), 0)
                        vIVST = IIf(Not IsDBNull(vRow("ivst")), vRow("ivst"), 0)
                    End If

                    Dim vV4 As Double


                    'PATRONALES
                    Dim v2 As Double
                    Dim v3 As Double
                    Dim v4 As Double
                    Dim v5 As Double
                    ' Charges the part of salary above three minimum wages: (SBC - 3*SalMin) *
                    ' cpt% * days. It is floored at zero when SBC is below that threshold.
                    vV4 = (vSBC - (vSalMin * 3)) * (vcpt / 100) * vDiasCPT
                    If vV4 < 0 Then vV4 = 0
                    v2 = vSBC * (vpdt / 100) * vDiasPDT
                    v3 = vSBC * (vcrpt / 100) * vDiasCRPT
                    ' The IVT and CVT bases are capped at vIVST or vCVST minimum wages. Example:
                    ' with SalMin 100 and vCVST 25, an integrated salary of 3000 exceeds 2500, so
                    ' CVT uses 2500 * cvt% * days.
                    If mT.SueldoIntegrado >= vIVST * vSalMin Then
                        v4 = vSalMin * vIVST * (vivt / 100) * vDiasIVT
                    Else
                        v4 = mT.SueldoIntegrado * (vivt / 100) * vDiasIVT
                    End If

                    If mT.SueldoIntegrado >= vCVST * vSalMin Then
                        v5 = vSalMin * vCVST * (vcvt / 100) * vDiasCVT
                    Else
                        v5 = mT.SueldoIntegrado * (vcvt / 100) * vDiasCVT
                    End If
                    If vV4 < 0 Then vV4 = 0
                    ' 52 is the sum of all five parts, while 52A keeps only the IVT and CVT parts.
                    mC("52").Total = vV4 + v2 + v3 + v4 + v5
                    mC("52A").Total = v4 + v5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 51B: Cap1 replaces the total only when captured, and Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("53A").Capturado Then
                mC("53A").Total = mC("53A").Cap1
            End If
            mC("53A").Exento = 0
            mC("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fund concepts 54 and 54A mirror 42 unless captured. A capture whose Cap1 is 0 changes
    ''' nothing, and TipoNomina 6 forces both to zero.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            If mC("54").Capturado Then
                If mC("54").Cap1 <> 0 Then
                    mC("54").Total = mC("54").Cap1
                    mC("54A").Total = mC("54").Cap1
                End If

            Else
                mC("54").Total = mC("42").Total
                mC("54A").Total = mC("42").Total

                If mP.TipoNomina = 6 Then   'fondos
                    mC("54").Total = 0
                    mC("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

End Class
