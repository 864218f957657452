' Tax routines for a payroll calculation, written as a partial class that implements I_FORMULARIO.
' Every method receives a worker, a period and a concept collection keyed by codes such as "PGR1",
' "IMP1", "CRED", "51" and "51A", and writes results into the concepts' Total, Saldo, Exento or
' Gravado fields in place rather than returning a value. Captured amounts (Capturado with Cap1,
' Cap2, Cap3) override computed ones, usually taking the first nonzero of the three. Tax amounts
' come either from the bracket lookups GetTablaImpuestos113/114/115 (LimiteInferior, CuotaFija,
' Excedente) or from CLS_IMPUESTOS.CalculoReglamento113_ and its ISPT result. The ISPT methods set
' IMP1, CRED, 51 and 51A, and d_51x_REGLAMENTO_86_ can zero those four again, so its zeroing only
' holds when it runs after them. Any exception is caught and shown in a MessageBox, leaving
' whatever concepts were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's taxable income from PGR1 and gets IMP1 and CRED from the bracket
    ''' tables. At month end each is the full monthly figure minus what was already accumulated this
    ''' month. Before month end each is prorated by the days applied in this period. The sign of
    ''' IMP1 - CRED then decides whether the net goes to 51 (tax) or to 51A (negative amount),
    ''' followed by month-end scaling and capture overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' SecuenciasEventuaRestantes
        Try
            Dim iTRABAJADOR = mTRABAJADOR
            Dim iCONCEPTOS = mCONCEPTOS
            Dim iPERIODO = mPERIODO
            Dim iMANUALES = mANUALES
            '--------------- Calcular SUBS y ISPT
            Dim iSecuenciasMesRestantes As Double = iPERIODO.SecuenciasMes - iPERIODO.SecuenciaActual + 1
            If iSecuenciasMesRestantes <= 0 Then iSecuenciasMesRestantes = 1
            ' Any category other than "SEMANAL" gets 15 days. However, the IMP1 and CRED branches
            ' below handle only "SEMANAL" and "QUINCENAL", so other categories leave those totals
            ' unchanged.
            Dim iDiasPeriodo As Integer = IIf(iPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Example (weekly, 3 sequences remaining): 3 * 7 = 21 days, and the next line removes
            ' the current period, leaving 14 future days. At month end there are no future days to
            ' project.
            Dim iDiasRestantes As Double = IIf(iPERIODO.IsMesFin, 0, iSecuenciasMesRestantes * iDiasPeriodo)
            If iDiasRestantes > 0 Then iDiasRestantes -= iDiasPeriodo
            ' Unlike iDiasRestantes, this keeps the current period included (21 in the weekly
            ' example) and is the divisor for the before-month-end proration. It is 0 at month
            ' end, but the month-end branches do not divide by it.
            Dim iDiasPeriodoAplicado As Double = IIf(iPERIODO.IsMesFin, 0, iSecuenciasMesRestantes * iDiasPeriodo)
            Dim iDiasMes As Integer = iPERIODO.SecuenciasMes * iDiasPeriodo
            ' Days applied in this run from DVIG, SEPD and DVAC. These are the multiplier for
            ' every before-month-end proration below.
            Dim iDiasAplicadosDNOM_DPEND_DVAC As Double = iCONCEPTOS("DVIG").Total + iCONCEPTOS("SEPD").Total + iCONCEPTOS("DVAC").Total
            ' Adds the month's accumulated days for the same three concepts. CInt rounds to the
            ' nearest integer, with ties going to even.
            Dim iDiasDNOM_DPEND_DVAC = CInt(iDiasAplicadosDNOM_DPEND_DVAC + iMANUALES("DVIG").AcumuladoMensual + iMANUALES("SEPD").AcumuladoMensual + iMANUALES("DVAC").AcumuladoMensual)
            '--------------- Obtener Sueldos Cotizados e Imp - Cred  y Sueldos Cotizados e Imp - Cred
            Dim iTotalPGR1 As Double
            ' A captured PGR1 replaces the current total with Cap1 and is used as the monthly
            ' income as is, with no accumulated amount or projected salary added.
            If iCONCEPTOS("PGR1").Capturado Then
                iCONCEPTOS("PGR1").Total = iCONCEPTOS("PGR1").Cap1
                iTotalPGR1 = iCONCEPTOS("PGR1").Total
            Else
                ' Example: Total 3000, accumulated 6000, daily salary 400 and 14 future days give
                ' 3000 + 6000 + 5600 = 14600 of projected monthly income.
                iTotalPGR1 = iCONCEPTOS("PGR1").Total + iMANUALES("PGR1").AcumuladoMensual + (iTRABAJADOR.SueldoDiario * iDiasRestantes)
            End If
            If iCONCEPTOS("PGR1").Total > 0 Then
                Dim iTBIMP As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(iTotalPGR1)
                Dim iTBSUBS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(iTotalPGR1)
                Dim iTBCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(iTotalPGR1)
                '----- Calcular IMP1 - CRED
                If iCONCEPTOS("IMP1").Capturado Then
                    iCONCEPTOS("IMP1").Total = iCONCEPTOS("IMP1").Cap1
                Else
                    Dim iPGR1_linfIMP As Double = iTBIMP.LimiteInferior
                    Dim iPGR1_afIMP As Double = iTBIMP.CuotaFija
                    Dim iPGR1_alIMP As Double = (iTBIMP.Excedente / 100)
                    ' Bracket formula: excess over the lower limit times the percentage, plus the
                    ' fixed fee. Example: 14600 with limit 10000, 20% and fee 800 gives 4600 * 0.2
                    ' + 800 = 1720.
                    Dim iPGR1_ValorISPT As Double = ((iTotalPGR1 - iPGR1_linfIMP) * iPGR1_alIMP) + iPGR1_afIMP
                    If iPERIODO.Categoria = "SEMANAL" Then
                        If iPERIODO.IsMesFin Then
                            ' When no days were applied in the period or in the month, no tax is
                            ' charged, whatever the income.
                            If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                iCONCEPTOS("IMP1").Total = 0
                            Else
                                ' At month end, the charge is the full monthly tax minus the IMP1
                                ' already accumulated this month, so the month settles to the
                                ' table amount. This can be negative if more was already withheld.
                                iCONCEPTOS("IMP1").Total = iPGR1_ValorISPT - iMANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            'Monto = (imp1 - isconimp1) / (dias * secuenciasMes) * dnom
                            If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                iCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Example: (1720 - 500 accumulated) / 21 * 7 = 406.67 for a weekly
                                ' period with 7 applied days.
                                iCONCEPTOS("IMP1").Total = (iPGR1_ValorISPT - iMANUALES("IMP1").AcumuladoMensual) / iDiasPeriodoAplicado * iDiasAplicadosDNOM_DPEND_DVAC
                            End If
                        End If
                    End If
                    If iPERIODO.Categoria = "QUINCENAL" Then
                        If iPERIODO.IsMesFin Then
                            If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                iCONCEPTOS("IMP1").Total = 0
                            Else
                                iCONCEPTOS("IMP1").Total = iPGR1_ValorISPT - iMANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            'Monto = (imp1 - isconimp1) / (dias * secuenciasMes) * dnom
                            If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                iCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Unlike the weekly branch, the accumulated IMP1 is not subtracted
                                ' here. Example: 1720 / 30 * 15 = 860 with 2 fortnights remaining.
                                iCONCEPTOS("IMP1").Total = iPGR1_ValorISPT / iDiasPeriodoAplicado * iDiasAplicadosDNOM_DPEND_DVAC
                            End If
                        End If
                    End If
                End If
                '----- Calcular CRED
                If iCONCEPTOS("CRED").Capturado Then
                    iCONCEPTOS("CRED").Total = iCONCEPTOS("CRED").Cap1
                Else
                    ' Only the fixed amount of table 115 is used for the credit. No excess or rate
                    ' applies.
                    Dim iPGR1_afCRED As Double = iTBCRED.CuotaFija
                    If iPGR1_afCRED > 0 Then
                        If iPERIODO.Categoria = "SEMANAL" Then
                            If iPERIODO.IsMesFin Then
                                If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                    iCONCEPTOS("CRED").Total = 0
                                Else
                                    iCONCEPTOS("CRED").Total = iPGR1_afCRED - iMANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                    iCONCEPTOS("CRED").Total = 0
                                Else
                                    ' Example: (300 - 100 accumulated) / 21 * 7 = 66.67.
                                    iCONCEPTOS("CRED").Total = (iPGR1_afCRED - iMANUALES("CRED").AcumuladoMensual) / iDiasPeriodoAplicado * iDiasAplicadosDNOM_DPEND_DVAC
                                End If
                            End If
                        End If
                        If iPERIODO.Categoria = "QUINCENAL" Then
                            If iPERIODO.IsMesFin Then
                                If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                    iCONCEPTOS("CRED").Total = 0
                                Else
                                    iCONCEPTOS("CRED").Total = iPGR1_afCRED - iMANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (iDiasDNOM_DPEND_DVAC + iDiasAplicadosDNOM_DPEND_DVAC) = 0 Then
                                    iCONCEPTOS("CRED").Total = 0
                                Else
                                    ' As with IMP1 in fortnightly periods, the accumulated CRED is
                                    ' not subtracted before prorating.
                                    iCONCEPTOS("CRED").Total = iPGR1_afCRED / iDiasPeriodoAplicado * iDiasAplicadosDNOM_DPEND_DVAC
                                End If
                            End If
                        End If
                    Else
                        iCONCEPTOS("CRED").Total = 0
                        If iMANUALES("CRED").AcumuladoMensual > 0 Then
                            iCONCEPTOS("CRED").Total = iMANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                iCONCEPTOS("IMP1").Total = 0
                iCONCEPTOS("CRED").Total = 0
            End If
            'Arma El Subsiduio y Impuesto
            Dim iTOTAL_ISPT As Double = iCONCEPTOS("IMP1").Total - iCONCEPTOS("CRED").Total
            ' A positive net goes to 51 and a negative one to 51A, kept negative. An exactly zero
            ' net writes neither concept, so both keep their previous totals.
            If iTOTAL_ISPT > 0 Then
                iCONCEPTOS("51").Total = iTOTAL_ISPT
                iCONCEPTOS("51A").Total = 0
            ElseIf iTOTAL_ISPT < 0 Then
                iCONCEPTOS("51").Total = 0
                iCONCEPTOS("51A").Total = iTOTAL_ISPT
            End If
            'Ajusta Subsidios y Recibos Extraordinarios Para Los Mensuales
            If Not iPERIODO.IsMesFin And (iCONCEPTOS("51A").Total <> 0) Then
                ' Before month end a negative net is not paid out. 51 and 51A are cleared and CRED
                ' is set equal to IMP1, so IMP1 - CRED nets to zero for this period.
                iCONCEPTOS("51").Total = 0
                iCONCEPTOS("51A").Total = 0
                iCONCEPTOS("CRED").Total = iCONCEPTOS("IMP1").Total
            End If
            'Ajusta Subsidios y Recibos Extraordinarios Para Los Mensuales
            If iPERIODO.IsMesFin And iCONCEPTOS("51A").Total < 0 Then
                ' At month end a negative 51A is scaled by the month's applied days over iDiasMes.
                ' Example: -200 with 20 of 30 days gives -200 / 30 * 20 = -133.33, while a full 30
                ' days keeps -200.
                iCONCEPTOS("51A").Total = (iCONCEPTOS("51A").Total / iDiasMes) * (iMANUALES("DVIG").AcumuladoMensual + iMANUALES("SEPD").AcumuladoMensual + iMANUALES("DVAC").AcumuladoMensual + iDiasAplicadosDNOM_DPEND_DVAC)
            End If
            'Si El 51 Es Capturado Hay Que Esto En Cero el 51A
            If iCONCEPTOS("51").Capturado Then
                ' A captured 51 takes the first nonzero of Cap1..Cap3. If all three are zero, the
                ' computed 51 stays, but 51A is still cleared.
                If iCONCEPTOS("51").Cap1 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap1
                ElseIf iCONCEPTOS("51").Cap2 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap2
                ElseIf iCONCEPTOS("51").Cap3 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap3
                End If
                iCONCEPTOS("51A").Total = 0
            End If

            'Si El 51A Es Capturado Hay Que Esto En Cero el 51
            If iCONCEPTOS("51A").Capturado Then
                ' Runs after the 51 capture, so when both are captured 51A wins and 51 ends at
                ' zero.
                If iCONCEPTOS("51A").Cap1 <> 0 Then
                    iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap1
                ElseIf iCONCEPTOS("51A").Cap2 <> 0 Then
                    iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap2
                ElseIf iCONCEPTOS("51A").Cap3 <> 0 Then
                    iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap3
                End If
                iCONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            ' The worker's Clave is included to identify which employee's calculation failed.
            ' Totals already written before the error remain set.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly projection variant. Period income is scaled to a 30.4166-day month from the DNOM and
    ''' DPEND days. IMP1, SUBS, SUBN and CRED are computed on that projection and prorated back to
    ''' the applied days, then the net goes to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR = mTRABAJADOR
            Dim iCONCEPTOS = mCONCEPTOS
            Dim iPERIODO = mPERIODO

            Dim iDiasPeriodo As Double = gPARAMS02.DiasProyecta


            Dim iDiasProyecta As Double

            Dim iDataTable As DataTable
            Dim iDiasPGR1 As Double
            Dim iPGR1_Total_Original As Double
            Dim iTotal_PGR1_DEV As Double
            Dim iTotal_ISPT As Double

            Dim iDiasAplicadosDNOM_DPEND As Double

            ' This month length is both the multiplier that projects period income to a month and
            ' the divisor that prorates monthly amounts back to days.
            iDiasPeriodo = 30.4166

            iDiasAplicadosDNOM_DPEND = iCONCEPTOS("DNOM").Total + iCONCEPTOS("DPEND").Total
            ' Example: 4000 over 15 days gives 4000 / 15 * 30.4166 ≈ 8111.09. With zero days,
            ' the projection is reset to 0 after the captures below.
            iDiasProyecta = iCONCEPTOS("PGR1").Total / iDiasAplicadosDNOM_DPEND * iDiasPeriodo
            ' Captures are read without checking Capturado: the first nonzero Cap replaces PGR1
            ' and the projection is recomputed from it.
            If Not iCONCEPTOS("PGR1").Cap1 = 0 Then                                'tipo_py=1
                iCONCEPTOS("PGR1").Total = iCONCEPTOS("PGR1").Cap1
                iDiasProyecta = iCONCEPTOS("PGR1").Total / iDiasAplicadosDNOM_DPEND * iDiasPeriodo
            ElseIf Not iCONCEPTOS("PGR1").Cap2 = 0 Then 'tipo_py=2
                iCONCEPTOS("PGR1").Total = iCONCEPTOS("PGR1").Cap2
                iDiasProyecta = iCONCEPTOS("PGR1").Total / iDiasAplicadosDNOM_DPEND * iDiasPeriodo
            ElseIf Not iCONCEPTOS("PGR1").Cap3 = 0 Then 'tipo_py=3
                iCONCEPTOS("PGR1").Total = iCONCEPTOS("PGR1").Cap3
                iDiasProyecta = iCONCEPTOS("PGR1").Total / iDiasAplicadosDNOM_DPEND * iDiasPeriodo
            End If
            ' Double division by zero does not throw, so with no days the projection would be
            ' Infinity or NaN. This reset must come before the bracket lookups.
            If iDiasAplicadosDNOM_DPEND = 0 Then iDiasProyecta = 0
            Dim iTBIMP As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(iDiasProyecta)
            Dim iTBSUBS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(iDiasProyecta)
            Dim iTBCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(iDiasProyecta)

            'IMP1 
            Dim iPGR1_linfIMP As Double = iTBIMP.LimiteInferior
            Dim iPGR1_afIMP As Double = iTBIMP.CuotaFija
            Dim iPGR1_alIMP As Double = (iTBIMP.Excedente / 100)
            Dim iPGR1_ValorISPT As Double = ((iDiasProyecta - iPGR1_linfIMP) * iPGR1_alIMP) + iPGR1_afIMP
            ' Example: a projection of 8111.09 with limit 7000, 15% and fee 600 gives 766.66
            ' monthly, which becomes 766.66 / 30.4166 * 15 ≈ 378.08 for 15 days.
            iCONCEPTOS("IMP1").Total = iPGR1_ValorISPT / iDiasPeriodo * iDiasAplicadosDNOM_DPEND

            'Ver Si Tiene Captura
            If iCONCEPTOS("IMP1").Capturado Then
                ' A captured IMP1 replaces the prorated value. If Cap1..Cap3 are all zero, the
                ' computed value stays.
                If iCONCEPTOS("IMP1").Cap1 <> 0 Then
                    iCONCEPTOS("IMP1").Total = iCONCEPTOS("IMP1").Cap1
                ElseIf iCONCEPTOS("IMP1").Cap2 <> 0 Then
                    iCONCEPTOS("IMP1").Total = iCONCEPTOS("IMP1").Cap2
                ElseIf iCONCEPTOS("IMP1").Cap3 <> 0 Then
                    iCONCEPTOS("IMP1").Total = iCONCEPTOS("IMP1").Cap3
                End If
            End If


            'SUBX
            Dim iPGR1_linfCRE As Double = iTBSUBS.LimiteInferior
            Dim iPGR1_afCRE As Double = iTBSUBS.CuotaFija
            Dim iPTE2_alCRE As Double = (iTBSUBS.Excedente / 100)
            ' The excess over the subsidy table's lower limit is multiplied by both the tax rate
            ' from table 113 and the subsidy percentage. The fee is added, and the result is
            ' scaled by FactorSubcidio.
            Dim iPGR1_ValorSUBS As Double = (((iDiasProyecta - iPGR1_linfCRE) * iPGR1_alIMP * iPTE2_alCRE) _
                                            + iPGR1_afCRE) * gPARAMS02.FactorSubcidio
            iCONCEPTOS("SUBS").Total = iPGR1_ValorSUBS / iDiasPeriodo * iDiasAplicadosDNOM_DPEND 'Subsidio / 30.4166 * (DNOM + DPEND)
            ' SUBN is the part removed by FactorSubcidio: the unscaled subsidy minus SUBS,
            ' prorated the same way. Example: an unscaled 200 with factor 0.8 gives SUBS 160 and
            ' SUBN 40 before proration.
            iCONCEPTOS("SUBN").Total = (((iDiasProyecta - iPGR1_linfCRE) * iPGR1_alIMP * iPTE2_alCRE) + iPGR1_afCRE - iPGR1_ValorSUBS) / iDiasPeriodo * iDiasAplicadosDNOM_DPEND

            'CRED
            Dim iPGR1_afCRED As Double = iTBCRED.CuotaFija
            iCONCEPTOS("CRED").Total = iPGR1_afCRED / iDiasPeriodo * iDiasAplicadosDNOM_DPEND
            'Ver Si Tiene Captura
            If iCONCEPTOS("CRED").Cap1 <> 0 Then
                ' As with PGR1, CRED captures apply without checking Capturado.
                iCONCEPTOS("CRED").Total = iCONCEPTOS("CRED").Cap1
            ElseIf iCONCEPTOS("CRED").Cap2 <> 0 Then
                iCONCEPTOS("CRED").Total = iCONCEPTOS("CRED").Cap2
            ElseIf iCONCEPTOS("CRED").Cap3 <> 0 Then
                iCONCEPTOS("CRED").Total = iCONCEPTOS("CRED").Cap3
            End If
            ' Both SUBS and CRED reduce the tax here, unlike the first method, which subtracts
            ' only CRED.
            iTotal_ISPT = iCONCEPTOS("IMP1").Total - (iCONCEPTOS("SUBS").Total + iCONCEPTOS("CRED").Total)
            ' A zero net falls into the Else branch, so 51A is written as 0 rather than left
            ' unchanged.
            If iTotal_ISPT > 0 Then
                iCONCEPTOS("51").Total = iTotal_ISPT
                iCONCEPTOS("51A").Total = 0
            Else
                iCONCEPTOS("51").Total = 0
                iCONCEPTOS("51A").Total = iTotal_ISPT
            End If
            ' A captured 51 here does not clear 51A.
            If iCONCEPTOS("51").Capturado Then
                If iCONCEPTOS("51").Cap1 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap1
                ElseIf iCONCEPTOS("51").Cap2 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap2
                ElseIf iCONCEPTOS("51").Cap3 <> 0 Then
                    iCONCEPTOS("51").Total = iCONCEPTOS("51").Cap3
                End If
            End If
            ' 51A captures apply without checking Capturado and do not clear 51, so both can end
            ' nonzero.
            If iCONCEPTOS("51A").Cap1 <> 0 Then
                iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap1
            ElseIf iCONCEPTOS("51A").Cap2 <> 0 Then
                iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap2
            ElseIf iCONCEPTOS("51A").Cap3 <> 0 Then
                iCONCEPTOS("51A").Total = iCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the extra tax caused by concepts 30, 21 and 29 when their Reglamento is 86.
    ''' Each amount is spread over a 30-day month as amount / 365 * 30 and added to monthly salary.
    ''' The tax increase over salary alone, divided by the spread amount, gives a rate that is
    ''' applied to the whole amount. Special periods then clear the ISPT concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Ok Sueldos
        Dim mISPT_SDO As New CLS_IMPUESTOS
        Dim mISPT_30 As New CLS_IMPUESTOS
        Dim mISPT_21 As New CLS_IMPUESTOS
        Try
            Dim iCONCEPTOS = mCONCEPTOS

            Dim iTotal_SDO As Double
            Dim iTotal_30 As Double

            Dim i29 As Double = 0
            Dim i30 As Double = 0
            Dim i21 As Double = 0

            ' The month is fixed at 30 days whatever the period's category or dates.
            Dim iDIAS_PERIODO As Integer = 30

            iTotal_SDO = mTRABAJADOR.SueldoDiario * iDIAS_PERIODO
            ' Tax on monthly salary alone is the baseline that each increment below is measured
            ' against.
            mISPT_SDO.CalculoReglamento113_(iTotal_SDO)

            If iCONCEPTOS("30").Reglamento = 86 Then
                Dim iFactor As Double
                Dim iMonto As Double
                Dim iIncrementoDiario As Double
                Dim iTolta_MasSueldoDiario As Double

                '----------------------------------------------------------------------------
                ' Incremento 
                '----------------------------------------------------------------------------
                If iCONCEPTOS("51B").Capturado Then
                    ' A captured 51B supplies i30 directly. A captured 51D supplies it only when
                    ' its Cap3 is 1; any other Cap3 leaves i30 at 0.
                    i30 = iCONCEPTOS("51B").Cap1
                Else
                    If iCONCEPTOS("51D").Capturado Then
                        If iCONCEPTOS("51D").Cap3 = 1 Then
                            i30 = iCONCEPTOS("51D").Cap1
                        End If
                    Else
                        ' Example: concept 30 of 7300 with no exempt part spreads to 7300 / 365 *
                        ' 30 = 600. If tax on 12600 exceeds tax on 12000 by 90, the rate is 0.15
                        ' and i30 = 7300 * 0.15 = 1095.
                        iTotal_30 = iCONCEPTOS("30").Total - iCONCEPTOS("EX30").Total
                        iMonto = iTotal_30 / 365 * iDIAS_PERIODO
                        iTolta_MasSueldoDiario = iTotal_SDO + iMonto
                        mISPT_30.CalculoReglamento113_(iTolta_MasSueldoDiario)
                        iFactor = mISPT_30.ISPT - mISPT_SDO.ISPT
                        ' With nothing to spread, the rate would divide by zero, so the increment
                        ' is set to 0 instead.
                        If Not iMonto = 0 Then
                            iIncrementoDiario = iFactor / iMonto
                            i30 = iTotal_30 * iIncrementoDiario
                        Else
                            i30 = 0
                        End If
                    End If
                End If
            Else
                i30 = 0
            End If

            '----------------------------------------------------------------------------
            ' Consolidado
            '----------------------------------------------------------------------------

            If iCONCEPTOS("21").Reglamento = 86 Then
                ' Same increment method as concept 30, applied to concept 21 net of EX21. Captures
                ' of 51B and 51D are not consulted here.
                Dim iFactor As Double
                Dim iMonto As Double
                Dim iIncrementoDiario As Double
                Dim iTolta_MasSueldoDiario As Double
                Dim iTotal_21 As Double

                iTotal_21 = iCONCEPTOS("21").Total - iCONCEPTOS("EX21").Total
                iMonto = iTotal_21 / 365 * iDIAS_PERIODO
                iTolta_MasSueldoDiario = iTotal_SDO + iMonto
                mISPT_21.CalculoReglamento113_(iTolta_MasSueldoDiario)
                iFactor = mISPT_21.ISPT - mISPT_SDO.ISPT
                If Not iMonto = 0 Then
                    iIncrementoDiario = iFactor / iMonto
                    i21 = iTotal_21 * iIncrementoDiario
                Else
                    i21 = 0
                End If
            Else
                i21 = 0
            End If

            '----------------------------------------------------------------------------
            ' Calculo Sobrante 1ra Quincena 
            '----------------------------------------------------------------------------
            If iCONCEPTOS("29").Reglamento = 86 Then
                Dim iFactor As Double
                Dim iMonto As Double
                Dim iIncrementoDiario As Double
                Dim iTolta_MasSueldoDiario As Double
                Dim iTotal_29 As Double

                ' Concept 29 has no exempt part subtracted. It reuses mISPT_21, which is fine
                ' because i21 was already taken from it above.
                iTotal_29 = iCONCEPTOS("29").Total
                iMonto = iTotal_29 / 365 * iDIAS_PERIODO
                iTolta_MasSueldoDiario = iTotal_SDO + iMonto
                mISPT_21.CalculoReglamento113_(iTolta_MasSueldoDiario)
                iFactor = mISPT_21.ISPT - mISPT_SDO.ISPT
                If Not iMonto = 0 Then
                    iIncrementoDiario = iFactor / iMonto
                    i29 = iTotal_29 * iIncrementoDiario
                Else
                    i29 = 0
                End If
            Else
                i29 = 0
            End If

            '----------------------------------------------------------------------------
            '51B
            '----------------------------------------------------------------------------
            If iCONCEPTOS("51B").Capturado Then
                ' A captured 51B replaces the summed increments with Cap1.
                iCONCEPTOS("51B").Total = iCONCEPTOS("51B").Cap1
            Else


                ' The three increments add up to 51B. A negative sum is clamped to 0.
                iCONCEPTOS("51B").Total = i30 + i21 + i29
                If iCONCEPTOS("51B").Total < 0 Then
                    iCONCEPTOS("51B").Total = 0
                End If
            End If

            ' Special periods that are not also IsEspecial2 get no regular tax or subsidy. This
            ' clears values set by the ISPT methods if those ran earlier.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                iCONCEPTOS("51A").Total = 0
                iCONCEPTOS("51").Total = 0
                iCONCEPTOS("IMP1").Total = 0
                iCONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_LANRANIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C to PGR3 times the effective tax rate of the worker's salary for the calendar month
    ''' of the period start, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim i30 As Double = 0
        Dim mISPT As New CLS_IMPUESTOS
        Try
            Dim iCONCEPTO = mCONCEPTOS("51C")
            ' A capture takes the first nonzero of Cap1..Cap3. If all three are zero, the total is
            ' forced to 0 rather than computed.
            If iCONCEPTO.Capturado Then
                If iCONCEPTO.Cap1 <> 0 Then
                    iCONCEPTO.Total = iCONCEPTO.Cap1
                ElseIf iCONCEPTO.Cap2 <> 0 Then
                    iCONCEPTO.Total = iCONCEPTO.Cap2
                ElseIf iCONCEPTO.Cap3 <> 0 Then
                    iCONCEPTO.Total = iCONCEPTO.Cap3
                Else
                    iCONCEPTO.Total = 0
                End If
            Else
                ' Uses real calendar days, for example 29 for February of a leap year, unlike the
                ' fixed 30 of the Reglamento 86 method.
                Dim iDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim iTotalSueldo As Double = mTRABAJADOR.SueldoDiario * iDiasMes

                mISPT.CalculoReglamento113_(iTotalSueldo)

                ' Example: 1200 tax / 9000 salary ≈ 0.1333, so PGR3 of 3000 gives 400. Zero salary
                ' gives a rate of 0.
                If iTotalSueldo <> 0 Then i30 = mISPT.ISPT / iTotalSueldo

                Dim iTotalPGR3 As Double = mCONCEPTOS("PGR3").Total
                Dim iTotal As Double = iTotalPGR3 * i30

                iCONCEPTO.Total = iTotal
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 51D is changed. With Cap3 = 0 it takes Cap1; any other Cap3 sets the total
    ''' to 0.01. d_51x_REGLAMENTO_86_ separately reads Cap3 = 1 to use this concept's Cap1 as its
    ''' increment.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTO = mCONCEPTOS("51D")
            If iCONCEPTO.Capturado Then
                If iCONCEPTO.Cap3 = 0 Then
                    iCONCEPTO.Total = iCONCEPTO.Cap1
                Else
                    iCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1..Cap3 replaces the 51B total, with Capturado not checked. If all
    ''' are zero, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If Not iCONCEPTOS("51B").Cap1 = 0 Then
                iCONCEPTOS("51B").Total = iCONCEPTOS("51B").Cap1
            ElseIf Not iCONCEPTOS("51B").Cap2 = 0 Then
                iCONCEPTOS("51B").Total = iCONCEPTOS("51B").Cap2
            ElseIf Not iCONCEPTOS("51B").Cap3 = 0 Then
                iCONCEPTOS("51B").Total = iCONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 when Cap1 is zero. Otherwise it collects the instalment from
    ''' the worker's "51C" balances. Total is added to rather than reset, so its starting value
    ''' carries into the result.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("51C").Capturado Then
                If Not mCONCEPTOS("51C").Cap1 = 0 Then 'tipo_py=1
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim iSALDO As Double
                    Dim iSALDOS As CLS_SALDOS
                    Dim iCONCEPTO As CLS_CONCEPTO

                    For Each iSALDOS In mSALDOS

                        If iSALDOS.ClaveConcepto = "51C" Then
                            ' Example: Saldo 1000 and Descuento 300 add 300 and leave 700. Saldo
                            ' 200 and Descuento 300 add only 200 and leave 0. Equal values give 0,
                            ' which is not above zero, so the whole Saldo is taken.
                            iSALDO = iSALDOS.Saldo - iSALDOS.Descuento

                            iCONCEPTO = mCONCEPTOS("51C")
                            iCONCEPTO.Total += IIf(iSALDO > 0, iSALDOS.Descuento, iSALDOS.Saldo)
                            ' With several matching balances, Total accumulates each instalment,
                            ' but Saldo keeps only the last one's remainder.
                            mCONCEPTOS("51C").Saldo = IIf(iSALDO > 0, iSALDO, 0)

                        End If
                    Next
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as d_51B_AJUSTE_ISPT_ for 51E: the first nonzero capture wins and Capturado is
    ''' not checked.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If Not iCONCEPTOS("51E").Cap1 = 0 Then
                iCONCEPTOS("51E").Total = iCONCEPTOS("51E").Cap1
            ElseIf Not iCONCEPTOS("51E").Cap2 = 0 Then
                iCONCEPTOS("51E").Total = iCONCEPTOS("51E").Cap2
            ElseIf Not iCONCEPTOS("51E").Cap3 = 0 Then
                iCONCEPTOS("51E").Total = iCONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51B is captured its total becomes Cap1. Exento and Gravado are zeroed on every call
    ''' that gets this far, captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51B").Capturado Then
                iCONCEPTOS("51B").Total = iCONCEPTOS("51B").Cap1
            End If
            iCONCEPTOS("51B").Exento = 0
            iCONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-zero pattern for 51C. An uncaptured 51C keeps its computed total, while
    ''' its exempt and taxed parts are still cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51C").Capturado Then
                iCONCEPTOS("51C").Total = iCONCEPTOS("51C").Cap1
            End If
            iCONCEPTOS("51C").Exento = 0
            iCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D, taking only Cap1 and ignoring Cap3, unlike d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51D").Capturado Then
                iCONCEPTOS("51D").Total = iCONCEPTOS("51D").Cap1
            End If
            iCONCEPTOS("51D").Exento = 0
            iCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-zero pattern, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51E").Capturado Then
                iCONCEPTOS("51E").Total = iCONCEPTOS("51E").Cap1
            End If
            iCONCEPTOS("51E").Exento = 0
            iCONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G to 10% of concept 01A, with no capture override. Example: 5000 gives 500.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iTRABAJADOR = mTRABAJADOR
            Dim iCONCEPTOS = mCONCEPTOS
            Dim iPERIODO = mPERIODO
            Dim iMANUALES = mANUALES

            Dim iDataTable As DataTable
            Dim iDiasTotal, iDiasPeriodo, iDiasProyecta As Double
            Dim iDiasRestantes, iDiasRestantesYanoPagados, iPeriodoEnProceso As Double
            Dim iTotal, iTotal_PGR1, iTotal_PGR2, iTotal_PGR3, iTOTAL_ISPT As Double
            Dim iTBIMP, iTBSUBS, iTBCRED As CLS_TABLAS_IMPUESTOS

            Dim iHONORARIOS = iCONCEPTOS("01A").Total

            Dim iprima As Double = iHONORARIOS * 0.1

            iCONCEPTOS("51G").Total = iprima


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-zero pattern, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51H").Capturado Then
                iCONCEPTOS("51H").Total = iCONCEPTOS("51H").Cap1
            End If
            iCONCEPTOS("51H").Exento = 0
            iCONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-zero pattern, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCONCEPTOS = mCONCEPTOS
            If iCONCEPTOS("51I").Capturado Then
                iCONCEPTOS("51I").Total = iCONCEPTOS("51I").Cap1
            End If
            iCONCEPTOS("51I").Exento = 0
            iCONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
