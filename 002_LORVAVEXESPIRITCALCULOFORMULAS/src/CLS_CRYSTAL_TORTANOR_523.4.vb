' Computes a worker's payroll deduction concepts for one period: income tax withholding and the
' employment subsidy (direct, projected and table-based), a separate tax on concepts flagged as
' Reglamento 86, annual adjustment routing, IMSS employer quotas, an extraordinary union fee and
' the savings fund. Each function takes the worker, the period and the concept collections, reads
' current Totals, captured values (Capturado/Cap1) and monthly accumulations, and writes its
' results back into mCONCEPTOS instead of returning a value. A captured value generally overrides
' the computed one. The tax functions fill IMP1 and CRED first and then split their difference
' into 51 or 51A. d_51x_REGLAMENTO_86_ later zeroes those same concepts in special periods, so
' that zeroing holds only when it runs after the tax functions. Every function catches its own
' exceptions and reports them in a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.BO.PROCESOS.ENLACE

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes IMP1 (tax), CRED (subsidy) and the net 51/51A split for the period from the taxable
    ''' base PGR1+PSGR. At month end it uses the real monthly base; earlier in the month it projects
    ''' the base to a full month. Inside the nested With blocks, the ! operator binds to the
    ''' innermost object, mANUALES, so every ![X].AcumuladoMensual read is the amount already
    ''' accumulated this month. No return value is set; results live only in mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        'Aqui se Calcula
        'El dato a Integrar es Todo el Subsidio Diario entregado al trabajador en un mes

        Dim fTABLA_INFERIOR As Double
        Dim fCUOTA_FIJA As Double
        Dim fTASA_EXEDENTE As Double
        Dim WISR As Double
        Dim WSUBSIDIO As Double
        Dim _DiasProyecta As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES

#Region "INICIALIZACION DE VARIABLES"
                            ' Global number of days used to scale between a partial-period base
                            ' and a monthly base, in both directions.
                            Dim FACTOR_DIAS_PROYECTADO As Double = gPARAMS02.DiasProyecta
                            Dim wDiasPagoM As Double
                            Dim wFaltasM As Double
                            Dim wPagoEstPagoM As Double
                            Dim wPagoEstFaltasM As Double
                            'codigo nuevo siempre al mes anterior mes en curso y los dias del periodo
                            wDiasPagoM = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                            wFaltasM = wDiasPagoM - mCONCEPTOS.Item("DAUS").Total
                            ' The same five day concepts, summed from this month's accumulation
                            ' (mANUALES), for previously paid periods.
                            wPagoEstPagoM = ![DVIG].AcumuladoMensual + ![SEPD].AcumuladoMensual + ![DPEND].AcumuladoMensual + ![DVAC].AcumuladoMensual + ![DIASC].AcumuladoMensual
                            wPagoEstFaltasM = wPagoEstPagoM - ![DAUS].AcumuladoMensual
                            _DiasProyecta = wFaltasM + wPagoEstFaltasM
                            Dim wPGR1 As Double

#End Region

                            ' Tax and subsidy are computed only when the combined taxable base is
                            ' positive. Otherwise the Else branch zeroes IMP1, SUBS and CRED.
                            If (mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total) > 0 Then
                                ' At month end the base is the month's accumulated plus current
                                ' PGR1 and PSGR. Before month end that sum is turned into a daily
                                ' rate over wFaltasM days and multiplied by the projection factor.
                                ' Example: 6000 over 15 days with a factor of 30.4 gives
                                ' 6000/15*30.4 = 12160. Both branches give 0 when wFaltasM is not
                                ' positive, which also avoids the division by zero.
                                If mPERIODO.IsMesFin Then
                                    wPGR1 = IIf(wFaltasM > 0, ![PGR1].AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + ![PSGR].AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total, 0)
                                Else
                                    wPGR1 = IIf(wFaltasM > 0, (![PGR1].AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + ![PSGR].AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / wFaltasM * FACTOR_DIAS_PROYECTADO, 0)

                                End If
                                ' A captured PGR1 replaces both the concept total and the base
                                ' used for the table lookups, discarding the projection above.
                                If mCONCEPTOS.Item("PGR1").Capturado Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                    wPGR1 = mCONCEPTOS.Item("PGR1").Total
                                End If
                                ' Each table row is selected by the monthly base. The 113 row
                                ' supplies the bracket for the tax, and the 115 row's CuotaFija
                                ' supplies the subsidy amount.
                                Dim ti113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(wPGR1)
                                Dim ti114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(wPGR1)
                                Dim ti115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(wPGR1)
                                fTABLA_INFERIOR = ti113.LimiteInferior
                                fCUOTA_FIJA = ti113.CuotaFija
                                fTASA_EXEDENTE = ti113.Excedente / 100    'en Porciento
                                ' Bracket formula: excess over the lower limit times the
                                ' percentage rate, plus the fixed quota. Example: base 10000,
                                ' limit 8000, rate 20 and quota 500 give 2000*0.20+500 = 900.
                                WISR = (wPGR1 - fTABLA_INFERIOR) * fTASA_EXEDENTE + fCUOTA_FIJA

                                ' At month end the tax already withheld this month (accumulated
                                ' IMP1) is subtracted, so this period carries only the remainder.
                                ' This can go negative, which the refund block below handles.
                                ' Otherwise the monthly tax is scaled back to the period:
                                ' 900/30.4*15.
                                If mPERIODO.IsMesFin Then
                                    WISR = WISR - ![IMP1].AcumuladoMensual

                                Else
                                    WISR = WISR / FACTOR_DIAS_PROYECTADO * wFaltasM
                                End If
                                mCONCEPTOS.Item("IMP1").Total = WISR
                                ' A captured IMP1 overrides the computed tax after it has been
                                ' written.
                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                End If
                                ' SUBS is always cleared here. The subsidy amount is carried in
                                ' CRED instead.
                                mCONCEPTOS.Item("SUBS").Total = 0
                                WSUBSIDIO = ti115.CuotaFija
                                ' At month end the subsidy already granted (accumulated CRED) is
                                ' subtracted and the rest is prorated by wFaltasM over the
                                ' period's Dias. Before month end it is prorated over the
                                ' projection factor instead.
                                If mPERIODO.IsMesFin Then
                                    WSUBSIDIO = WSUBSIDIO - ![CRED].AcumuladoMensual
                                    WSUBSIDIO = WSUBSIDIO / mPERIODO.Dias * wFaltasM
                                Else
                                    WSUBSIDIO = WSUBSIDIO / FACTOR_DIAS_PROYECTADO * wFaltasM
                                End If

                                mCONCEPTOS.Item("CRED").Total = WSUBSIDIO
                                If mCONCEPTOS.Item("CRED").Capturado Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                End If


                            Else
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0

                            End If

                            Dim wImp1Cred As Double
                            ' A positive net (tax minus subsidy) goes to 51 and a negative one
                            ' to 51A as a negative amount. When it is exactly zero both are 0.
                            wImp1Cred = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                            If wImp1Cred > 0 Then
                                mCONCEPTOS.Item("51").Total = wImp1Cred
                                mCONCEPTOS.Item("51A").Total = 0

                            Else

                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = wImp1Cred

                            End If
                            'Devolucion de Subsidio cuando se genere ISR=0 siempre y cuando sea mes fin
                            Dim WDiasMes As Double
                            ' The subsidy refund adjustment runs only at month end and only when
                            ' the period has positive perceptions (PERC).
                            If mPERIODO.IsMesFin And mCONCEPTOS.Item("PERC").Total > 0 Then

                                ' Calendar days of the month containing the period start; used as
                                ' the divisor when prorating CRED.
                                WDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'Dias del Mes
                                Dim wTotalDiasPagados As Double
                                wTotalDiasPagados = 0
                                ' Current period's paid days minus absences and the absolute value
                                ' of DINCAP, so a negative incapacity count still reduces the
                                ' days. Unlike the earlier paid-days sum, DIASC is not included
                                ' here.
                                wTotalDiasPagados = wTotalDiasPagados + (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total)
                                wTotalDiasPagados = wTotalDiasPagados - (mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total))

                                'sumamos mes actual con el historial
                                wTotalDiasPagados = wTotalDiasPagados + (![DVIG].AcumuladoMensual +
                                                                        ![SEPD].AcumuladoMensual +
                                                                        ![DPEND].AcumuladoMensual +
                                                                        ![DVAC].AcumuladoMensual)
                                'restamos dias incapcidad e inasistencia del historial
                                wTotalDiasPagados = wTotalDiasPagados - (![DAUS].AcumuladoMensual + IIf(![DINCAP].AcumuladoMensual < 0,
                                                                                                          ![DINCAP].AcumuladoMensual * -1,
                                                                                                          ![DINCAP].AcumuladoMensual))
                                ' With the refund flag on and a negative IMP1, the excess
                                ' withholding is returned through concept 800 as a positive
                                ' amount. 51A then becomes the subsidy prorated by paid days,
                                ' negated. Example: CRED 300 in a 30-day month with 30 paid days
                                ' gives 51A = -300.
                                If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                    mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("CRED").Total / WDiasMes * wTotalDiasPagados * -1
                                    If mCONCEPTOS.Item("PERC").Total <= 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = 0
                                        mCONCEPTOS.Item("CRED").Total = 0
                                        mCONCEPTOS.Item("800").Total = 0
                                    End If
                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = 0
                                End If
                            End If

                            ' Captured overrides are applied last. Because 51A is checked after
                            ' 51, if both are captured, 51A wins and 51 ends at 0.
                            If mCONCEPTOS.Item("51").Capturado Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                mCONCEPTOS.Item("51A").Total = 0
                            End If
                            If mCONCEPTOS.Item("51A").Capturado Then
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included in the message so the failing employee can be
            ' identified in a batch run. The concepts keep whatever was written before the
            ' exception.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projected variant: the remaining periods of the month, counted from the current one, are
    ''' treated as repeating the current PGR1. The monthly tax and subsidy are computed on that
    ''' projection, and what is still owed is spread evenly over those remaining periods. ! again
    ''' reads monthly accumulations from mANUALES.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        'Aqui se Calcula
        'El dato a Integrar es Todo el Subsidio Diario entregado al trabajador en un mes

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES

                            Dim fTABLA_INFERIOR As Double
                            Dim fCUOTA_FIJA As Double
                            Dim fTASA_EXEDENTE As Double
                            Dim WISPT As Double
                            Dim TotalCreditoSalario As Double
                            Dim wPGR1 As Double
                            Dim WDiasProyecta As Integer

                            ' Number of periods left in the month, including the current one.
                            ' Example: 4 sequences in the month at sequence 2 gives 3. The value
                            ' is clamped to at least 1 so the later divisions never divide by zero
                            ' or a negative count.
                            WDiasProyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If WDiasProyecta <= 0 Then
                                WDiasProyecta = 1
                            End If

                            ' A captured PGR1 is used as the whole monthly base. Otherwise the
                            ' base is the current total times the remaining periods plus what has
                            ' already accumulated. Example: 2000*3 + 4000 = 10000.
                            If mCONCEPTOS.Item("PGR1").Capturado Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                wPGR1 = mCONCEPTOS.Item("PGR1").Total
                            Else
                                wPGR1 = mCONCEPTOS.Item("PGR1").Total * WDiasProyecta + ![PGR1].AcumuladoMensual

                            End If

                            ' The check uses PGR1's Total after any capture override, not the
                            ' projected base, so a zero current total skips the tax entirely.
                            If mCONCEPTOS.Item("PGR1").Total > 0 Then

                                Dim ti113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(wPGR1)
                                Dim ti114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(wPGR1)
                                Dim ti115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(wPGR1)

                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                Else
                                    fTABLA_INFERIOR = ti113.LimiteInferior
                                    fCUOTA_FIJA = ti113.CuotaFija
                                    fTASA_EXEDENTE = ti113.Excedente / 100

                                    WISPT = (wPGR1 - fTABLA_INFERIOR) * fTASA_EXEDENTE + fCUOTA_FIJA
                                    ' Monthly tax on the projected base minus tax already withheld
                                    ' this month, giving the amount still owed for the rest of the
                                    ' month.
                                    mCONCEPTOS.Item("IMP1").Total = (WISPT - ![IMP1].AcumuladoMensual)

                                End If

                                If mCONCEPTOS.Item("CRED").Capturado Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                Else
                                    TotalCreditoSalario = ti115.CuotaFija
                                    ' Subsidy is the 115 table's CuotaFija minus the subsidy
                                    ' already granted this month.
                                    mCONCEPTOS.Item("CRED").Total = (TotalCreditoSalario - ![CRED].AcumuladoMensual)

                                End If
                                ' Both amounts are divided by the remaining period count,
                                ' including captured ones. A captured IMP1 or CRED is therefore
                                ' treated as a monthly figure and spread the same way.
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / WDiasProyecta
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / WDiasProyecta
                            Else
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0
                            End If

                            Dim wImp1Cred As Double
                            ' Same net split as the direct calculation: a positive difference goes
                            ' to 51, and a zero or negative difference goes to 51A as a negative
                            ' amount.
                            wImp1Cred = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                            If wImp1Cred > 0 Then
                                mCONCEPTOS.Item("51").Total = wImp1Cred
                                mCONCEPTOS.Item("51A").Total = 0

                            Else

                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = wImp1Cred

                            End If

                            If mCONCEPTOS.Item("51").Capturado Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                mCONCEPTOS.Item("51A").Total = 0
                            End If
                            ' 51A is applied after 51, so when both are captured 51A keeps its
                            ' value and 51 ends at 0.
                            If mCONCEPTOS.Item("51A").Capturado Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                mCONCEPTOS.Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole calculation to a shared routine, passing the operation code through
    ''' unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          Operacion As String) As Object
        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the shared table-based tax routine. Only the worker, the period and the current
    ''' concepts are passed; there are no monthly accumulations.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through concept: a captured value becomes the total, and the exempt and taxed portions
    ''' are always reset to 0.
    ''' </summary>
    Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Same pass-through handling as 51C, applied to 51D.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Computes 51B, the extra tax attributed to concepts 30, 21 and 29 when they are flagged
    ''' Reglamento 86. For each flagged concept, the annual amount is reduced to a 30-day share and
    ''' added on top of 30 days of salary. The tax on that sum is compared with the tax on salary
    ''' alone, and the resulting effective rate is applied to the whole concept amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim wDiasCorrepondeExen30 As Integer
        Dim wCorrepondeExen30 As Double

        Dim wPERC86_30 As Double

        Dim wTotal86 As Double
        Dim wISRDif As Double
        Dim wFactor As Double
        Dim WISR As Double
        Dim wPERC As Double
        Dim wTotal30 As Double

        Dim wPERC86_21 As Double
        Dim wPERC86_29 As Double

        Dim cISR113 As New CLS_IMPUESTOS
        Dim cISRDif As New CLS_IMPUESTOS
        Dim cISRDif21 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS


                ' Fixed 30-day base: daily salary times 30. cISR113 holds the tax on this base
                ' without the employment subsidy, and every difference below is measured against
                ' it.
                wDiasCorrepondeExen30 = 30
                wCorrepondeExen30 = mTRABAJADOR.SueldoDiario * wDiasCorrepondeExen30
                cISR113.CalculoReglamento113SinSubsEmp_(wCorrepondeExen30)  'ISR SIN subsidio al empleo

                ' Concept 30 contributes only when its Reglamento is 86. A captured 51B supplies
                ' this part directly.
                If .Item("30").Reglamento = 86 Then

                    If .Item("51B").Capturado Then
                        wPERC86_30 = .Item("51B").Cap1
                    Else
                        ' *** 30 ****************************************************************************
                        wTotal30 = .Item("30").Total - .Item("EX30").Total
                        ' The taxable part of 30 (total minus exempt EX30) is converted to a
                        ' 30-day share. Example: 3650/365*30 = 300.
                        wFactor = wTotal30 / 365 * wDiasCorrepondeExen30

                        'ISR Complemetario
                        wISRDif = wCorrepondeExen30 + wFactor
                        cISRDif.CalculoReglamento113SinSubsEmp_(wISRDif) 'ISR DIFERENCIA

                        ' Extra tax caused by adding that share to the salary base. Dividing it by
                        ' the share gives an effective rate, which is then applied to the full
                        ' taxable amount. Example: extra tax 60 on a share of 300 is a rate of
                        ' 0.2, and 3650*0.2 = 730.
                        WISR = cISRDif.ISPT - cISR113.ISPT 'Diferencia ISR

                        ' A zero share would make the rate a division by zero, so the contribution
                        ' is set to 0 instead.
                        If wFactor <> 0 Then
                            wPERC = WISR / wFactor
                            wPERC86_30 = wTotal30 * wPERC
                        Else
                            wPERC86_30 = 0
                        End If

                        ' When either annual adjustment concept, 890Z or 590Z, is captured with a
                        ' nonzero value, concept 30 contributes nothing to 51B.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then wPERC86_30 = 0
                    End If
                Else
                    wPERC86_30 = 0
                End If

                ' *** 21 ****************************************************************************
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 follows the same steps using its total minus the exempt EX21.
                    wTotal86 = .Item("21").Total - .Item("EX21").Total
                    wFactor = wTotal86 / 365 * wDiasCorrepondeExen30
                    wISRDif = wCorrepondeExen30 + wFactor

                    cISRDif21.CalculoReglamento113SinSubsEmp_(wISRDif) 'ISR DIFERENCIA

                    WISR = cISRDif21.ISPT - cISR113.ISPT

                    If wFactor <> 0 Then
                        wPERC = WISR / wFactor
                        wPERC86_21 = wTotal86 * wPERC
                    Else
                        wPERC86_21 = 0
                    End If
                Else
                    wPERC86_21 = 0
                End If

                ' *** 29 ****************************************************************************
                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its whole total, with no exempt part subtracted.
                    wTotal86 = .Item("29").Total
                    wFactor = wTotal86 / 365 * wDiasCorrepondeExen30
                    wISRDif = wCorrepondeExen30 + wFactor

                    cISRDif21.CalculoReglamento113SinSubsEmp_(wISRDif) 'ISR DIFERENCIA

                    WISR = cISRDif21.ISPT - cISR113.ISPT

                    If wFactor <> 0 Then
                        wPERC = WISR / wFactor
                        wPERC86_29 = wTotal86 * wPERC
                    Else
                        wPERC86_29 = 0
                    End If
                Else
                    wPERC86_29 = 0
                End If

                ' A captured 51B replaces the sum. Otherwise the three contributions are added and
                ' the result is floored at 0.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = wPERC86_30 + wPERC86_21 + wPERC86_29
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' In periods marked IsEspecial but not IsEspecial2, the regular tax concepts (51,
                ' 51A, IMP1, CRED) are cleared so that only 51B applies.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes a captured 51D annual adjustment into one of two concepts by sign. A negative capture
    ''' becomes a positive 890Z and a positive capture becomes 590Z; zero routes nowhere. Afterwards
    ''' 51D's capture fields, total and exempt amount are cleared and the capture flag is dropped,
    ''' so the amount is not also carried in 51D.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim wC51D_890Z As CLS_CONCEPTO
            wC51D_890Z = mCONCEPTOS.Item("51D")
            If wC51D_890Z.Capturado Then
                If wC51D_890Z.Cap1 <> 0 Then
                    If wC51D_890Z.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = wC51D_890Z.Cap1 * -1
                    ElseIf wC51D_890Z.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = wC51D_890Z.Cap1
                    End If
                End If
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function

#Region "IMSS"
    ''' <summary>
    ''' Computes the employer IMSS quotas into 52, and the portion made of the capped quotas into
    ''' 52A. The rates come from the most recent row of the percentages table, and the day counts
    ''' come from the day concepts. A captured 52 bypasses the computation.
    ''' </summary>
    Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    mSALDOS As CLS_SALDOS_COLLECTION,
                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String) As Object


        Dim _sdi As Double

        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double
        Dim cvst As Integer
        Dim ivst As Integer
        Dim _dias_base_ As Integer

        Dim wSDIVariable As Double
        Dim wSDISDIVariable As Double
        Dim SalarioMinimoDf As Double

        Dim wANUALES As CLS_COLLECTION_CONCEPTOS
        Dim wPERIODO As CLS_PERIODO
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rowsPorcImss As DataRow()
        Dim row As DataRow
        Dim wUMA_Diario As Double

        Dim wCuotExed As Double
        Dim wCuotPatnl As Double
        Dim wIVSM As Double
        Dim CuotPatnlVar As Double
        Dim wCuotRiesgo As Double

        Dim wFactorEnfermedadM As Integer
        Dim wFactorPagosCero As Integer
        Dim wFactorPagosEspecie As Integer
        Dim wFactorRiesgoTrabajo As Integer
        Dim wFactorGuarderiati As Integer
        Dim wDiasCubiertos As Integer
        Try
            wCONCEPTOS = mCONCEPTOS
            wPERIODO = mPERIODO
            wTRABAJADOR = mTRABAJADOR
            wANUALES = mANUALES

            'dias de incapcidad o inasistenca que se pagaran completamente
            Dim wDiasDif As Integer

            ' When concept 52 has AplicaUma "SI", the reference daily amount is the UMA; otherwise
            ' it is the minimum wage. Both variables are loaded by the same rule.
            wUMA_Diario = IIf(wCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)   'Factor de UMA
            SalarioMinimoDf = IIf(wCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)   'Factor de 1 SM
            Dim wDiasDeFaltasAnt As Integer
            Dim wDiasAFaltarAnt As Integer
            Dim WDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'Dias del Mes
            'obteniendo factores faltantes del primer mes historico
            wDiasDeFaltasAnt = mANUALES.Item("DAUS").AcumuladoMensual
            ' Absences accumulated this month, excluding incapacity and the DIASM and DIAST day
            ' types.
            wDiasDeFaltasAnt = wDiasDeFaltasAnt - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
            If wDiasCubiertos >= 7 Then wDiasDeFaltasAnt = wDiasDeFaltasAnt - 7 Else wDiasDeFaltasAnt = 0

            'cuantos dias a faltar del mes actual
            wDiasAFaltarAnt = mCONCEPTOS.Item("DAUS").Total
            ' Absences in the current period, excluding the same day types. The combined count is
            ' floored at 0.
            wDiasAFaltarAnt = wDiasAFaltarAnt - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
            wDiasDif = wDiasDeFaltasAnt + wDiasAFaltarAnt
            wDiasDif = IIf(wDiasDif < 0, 0, wDiasDif)


            'dias cotizados en el imss, periodo actual sujeto a modificacion
            _dias_base_ = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total

            Dim wDiasPagoEstabilizado As Integer = 0

            ' One extra contribution day is added only when all of these hold: a 31-day month, a
            ' period category starting with Q or M, month end, worker factor category "C", the
            ' PagoConfianza parameter set, and operation "N".
            If (WDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin) And wTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                wDiasPagoEstabilizado = 1
            End If

            With mCONCEPTOS.Item("52")
                'agregamos 1 dia para el imss por el pago de estabilizados
                _dias_base_ = _dias_base_ + wDiasPagoEstabilizado

                ' Day counts per quota branch: contribution days minus incapacity-type days. The
                ' last two branches also subtract current-period absences. Example: 15 base days
                ' with 2 incapacity days and 1 absence gives 13 for the first three branches and
                ' 12 for the other two. All counts are then floored at 0.
                wFactorEnfermedadM = _dias_base_ - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                wFactorPagosCero = _dias_base_ - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                wFactorPagosEspecie = _dias_base_ - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                wFactorRiesgoTrabajo = _dias_base_ - wDiasAFaltarAnt - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                wFactorGuarderiati = _dias_base_ - wDiasAFaltarAnt - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)


                wFactorEnfermedadM = IIf(wFactorEnfermedadM < 0, 0, wFactorEnfermedadM)
                wFactorPagosCero = IIf(wFactorPagosCero < 0, 0, wFactorPagosCero)
                wFactorPagosEspecie = IIf(wFactorPagosEspecie < 0, 0, wFactorPagosEspecie)
                wFactorRiesgoTrabajo = IIf(wFactorRiesgoTrabajo < 0, 0, wFactorRiesgoTrabajo)
                wFactorGuarderiati = IIf(wFactorGuarderiati < 0, 0, wFactorGuarderiati)


                ' Captured path: a nonzero Cap1 becomes the total and is also added to DNOM.
                ' Otherwise the first nonzero of Cap2 and Cap3 is used, or 0 if both are zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else

                    ' Workers whose daily salary is below the minimum wage times 1.0452 get 52 set
                    ' to 0, and the function exits before any quota is computed. 52A is left
                    ' untouched.
                    If wTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        wCONCEPTOS.Item("52").Total = 0
                        Exit Function
                    End If

                    wSDIVariable = (wCONCEPTOS.Item("DVAC").Total * wCONCEPTOS.Item("21").Total + wCONCEPTOS.Item("30").Total) / 365

                    wSDISDIVariable = (wCONCEPTOS.Item("10").Total + wCONCEPTOS.Item("19").Total + wCONCEPTOS.Item("18").Total + wCONCEPTOS.Item("17").Total + wCONCEPTOS.Item("45").Total) / _dias_base_
                    _sdi = wTRABAJADOR.SueldoIntegrado

                    'tabla de cotizaciones patronales
                    rowsPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If rowsPorcImss.Length > 0 Then
                        row = rowsPorcImss(0)
                        cpt = IIf(IsDBNull(row("cpt")), 0, row("cpt"))  'Cuota Patronal
                        pdt = IIf(IsDBNull(row("pdt")), 0, row("pdt"))  'patronal adicional
                        crpt = IIf(IsDBNull(row("crpt")), 0, row("crpt"))  'cuota de riesgo de trabajo patronal
                        ivt = IIf(IsDBNull(row("ivt")), 0, row("ivt"))  'cuota patronal
                        cvt = IIf(IsDBNull(row("cvt")), 0, row("cvt"))  'cuota patronal variable
                        cvst = IIf(IsDBNull(row("cvst")), 0, row("cvst"))
                        ivst = IIf(IsDBNull(row("ivst")), 0, row("ivst"))
                    End If

#Region "IMPORTE IMSS"

                    'Cuota patronal sobre el excedente de 3 veces la UMA
                    wCuotExed = (_sdi - (wUMA_Diario * 3)) * (cpt / 100) * wFactorEnfermedadM
                    If wCuotExed < 0 Then wCuotExed = 0

                    'Cuota patronal adicional
                    wCuotPatnl = _sdi * (pdt / 100) * wFactorPagosCero

                    'Cuota patronal sobre grupo de riesgo
                    wCuotRiesgo = _sdi * (crpt / 100) * wFactorPagosEspecie

                    ' The salary used for this quota is capped at ivst times the reference amount.
                    ' Below the cap, the actual integrated salary is used.
                    If wTRABAJADOR.SueldoIntegrado >= ivst * wUMA_Diario Then
                        wIVSM = wUMA_Diario * ivst * (ivt / 100) * wFactorRiesgoTrabajo
                    Else
                        wIVSM = wTRABAJADOR.SueldoIntegrado * (ivt / 100) * wFactorRiesgoTrabajo
                    End If

                    'Cuota patronal variable
                    If wTRABAJADOR.SueldoIntegrado >= cvst * wUMA_Diario Then
                        CuotPatnlVar = wUMA_Diario * cvst * (cvt / 100) * wFactorGuarderiati
                    Else
                        CuotPatnlVar = wTRABAJADOR.SueldoIntegrado * (cvt / 100) * wFactorGuarderiati
                    End If

                    If wCuotExed < 0 Then wCuotExed = 0

                    'Totalizamos las cuotas
                    wCONCEPTOS.Item("52").Total = wCuotExed + wCuotPatnl + wCuotRiesgo + wIVSM + CuotPatnlVar
                    ' 52 holds the sum of all five quotas, while 52A holds only the two capped
                    ' ones.
                    wCONCEPTOS.Item("52A").Total = wIVSM + CuotPatnlVar
#End Region

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "53A Cuota Sindical"
    ''' <summary>
    ''' Pass-through union fee: a captured value becomes the total, and the exempt and taxed
    ''' portions are always reset to 0.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "54 AHORRO"
    ''' <summary>
    ''' Savings fund: 54 and 54A receive the same amount, taken either from 54's capture or from
    ''' concept 42's total. In the computed case, each concept's balance is copied from mSALDOS when
    ''' a balance entry for it exists.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                    Else
                        If mCONCEPTOS.Item("54").Capturado Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        Else
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                            ' The lookups are guarded because a worker may have no stored balance
                            ' for 54 or 54A. In that case the concept's Saldo is left as it was.
                            If mSALDOS("54") IsNot Nothing Then mCONCEPTOS.Item("54").Saldo = mSALDOS("54").Saldo
                            If mSALDOS("54A") IsNot Nothing Then mCONCEPTOS.Item("54A").Saldo = mSALDOS("54A").Saldo
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
