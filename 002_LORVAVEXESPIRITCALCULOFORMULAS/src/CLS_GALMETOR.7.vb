' Computes a worker's income-tax concepts for one payroll period by reading and writing the Total,
' Saldo, Exento and Gravado fields of concepts looked up by code, such as "PGR1", "IMP1", "CRED",
' "51" and "51A". The main routines turn the period's pay into a monthly base and look up a
' bracket row, either through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS.CalculoReglamento113_. They
' apply lower limit, marginal percentage and fixed fee, then scale the result back to the period's
' days. Captured values (Capturado, Cap1 to Cap3) override computed ones throughout. The routines
' share only the passed collections and gPARAMS02, and several overwrite concepts that others
' compute, so the order of calls decides the final totals. Errors are caught and shown in a
' MessageBox instead of being raised.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports Espirit
Imports Espirit.Consulta
Imports LORVAVEX.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GALMETOR 
    Implements I_FORMULARIO

#Region "IMPUESTOS"

    ''' <summary>
    ''' Projects the month's taxable income from the current PGR1, PGR1 already accumulated this
    ''' month and the daily salary times the remaining days. It taxes that projection with the 113
    ''' table and takes the credit from the 115 table. Outside month end, it charges only the share
    ''' matching this period's days. The net of IMP1 minus CRED is then split into "51" or "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'MISMO QUE LA 13 PERO NUEVO REGLAMENTO
        Dim pTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try

            ' pTRABAJADOR is declared before Try so the Catch block can show the worker's Clave.
            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Counts the sequences left in the month including the current one, e.g. SecuenciasMes
            ' 4 and SecuenciaActual 2 give 3; a current sequence past the month end is clamped to
            ' 1.
            Dim SecsRestantes As Double = pPERIODO.SecuenciasMes - pPERIODO.SecuenciaActual + 1
            If SecsRestantes <= 0 Then SecsRestantes = 1
            ' IIf evaluates both branches; SEMANAL projects 7 days per sequence and every other
            ' category, QUINCENAL included, projects 15.
            Dim SecProyecta As Integer = IIf(pPERIODO.Categoria = "SEMANAL", 7, 15)

            ' On month end nothing is projected; otherwise one sequence is taken off below so only
            ' the periods after this one are projected, e.g. weekly with 3 sequences left gives 21
            ' - 7 = 14 days.
            Dim DiasProyecta As Double = IIf(pPERIODO.IsMesFin, 0, SecsRestantes * SecProyecta)
            If DiasProyecta > 0 Then DiasProyecta = DiasProyecta - SecProyecta

            ' Same product without subtracting the current sequence, used as the proration
            ' divisor; it is 0 on month end but is only divided by in the non-month-end branches,
            ' where it is at least SecProyecta.
            Dim dias_ajuste_isr_2013 As Double = IIf(pPERIODO.IsMesFin, 0, SecsRestantes * SecProyecta) 'Vuelta atras al cambio desde el 2016-02-15
            ' Days covered by the whole month's sequences, e.g. 4 weekly sequences give 28; it
            ' divides the month-end negative balance further down.
            Dim SecsMes As Integer = pPERIODO.SecuenciasMes * SecProyecta

            ''Periodos Imss para hacer ajuste anual del isr 
            Dim mes As Double = pCONCEPTOS("DVIG").Total + pCONCEPTOS("SEPD").Total + pCONCEPTOS("DVAC").Total
            ' Adds this period's days (mes) to the month's accumulated DVIG, SEPD and DVAC days;
            ' CInt rounds to the nearest integer. The zero tests below use this to skip tax when
            ' no days were worked this month.
            Dim acumulado_mensual_periodo_imss As Integer = CInt(mes + pMANUALES("DVIG").AcumuladoMensual + pMANUALES("SEPD").AcumuladoMensual + pMANUALES("DVAC").AcumuladoMensual)

            Dim pgr1 As Double
            ' A captured PGR1 replaces the projected base outright, so no accumulated or projected
            ' amount is added to it.
            If pCONCEPTOS("PGR1").Capturado Then
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                pgr1 = pCONCEPTOS("PGR1").Total
            Else
                ' Example: Total 2100, accumulated 4200, SueldoDiario 300 and 14 projected days
                ' give 2100 + 4200 + 4200 = 10500 as the monthly base.
                pgr1 = pCONCEPTOS("PGR1").Total + pMANUALES("PGR1").AcumuladoMensual + (pTRABAJADOR.SueldoDiario * DiasProyecta)
            End If

            Dim ispt As Double
            Dim subs As Double
            Dim cred As Double
            ' The test is on the current period's PGR1 Total, not on pgr1, so income only from
            ' earlier periods this month yields zero IMP1 and CRED.
            If pCONCEPTOS("PGR1").Total > 0 Then

                Dim ts_ispt = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1)
                Dim ts_subs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1)
                Dim ts_cred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1)


                If pCONCEPTOS("IMP1").Capturado Then
                    'SI ES CAPTURADO
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                Else

                    Dim _limite_inferior As Double = ts_ispt.LimiteInferior
                    Dim _cuota_fija As Double = ts_ispt.CuotaFija
                    Dim _tasa_excedente As Double = ts_ispt.Excedente / 100
                    ' Bracket formula on the monthly base, e.g. pgr1 10000, LimiteInferior 8000,
                    ' Excedente 20 and CuotaFija 500 give 2000 * 0.20 + 500 = 900.
                    Dim _1A As Double = (pgr1 - _limite_inferior) * _tasa_excedente + _cuota_fija
                    ' Weekly: month end charges the whole monthly tax minus IMP1 already withheld
                    ' this month. Other weeks charge that difference per projection day times this
                    ' period's days, e.g. (900 - 300) / 21 * 7 = 200.
                    If pPERIODO.Categoria = "SEMANAL" Then
                        If pPERIODO.IsMesFin Then
                            If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                pCONCEPTOS("IMP1").Total = _1A - pMANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                pCONCEPTOS("IMP1").Total = (_1A - pMANUALES("IMP1").AcumuladoMensual) / dias_ajuste_isr_2013 * mes
                            End If
                        End If
                    End If
                    ' Fortnightly month end matches the weekly rule, but other fortnights prorate
                    ' the full monthly tax without subtracting accumulated IMP1. Categories other
                    ' than SEMANAL and QUINCENAL leave IMP1 unchanged.
                    If pPERIODO.Categoria = "QUINCENAL" Then
                        If pPERIODO.IsMesFin Then
                            If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                pCONCEPTOS("IMP1").Total = _1A - pMANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                pCONCEPTOS("IMP1").Total = _1A / dias_ajuste_isr_2013 * mes
                            End If
                        End If
                    End If

                End If


                If pCONCEPTOS("CRED").Capturado Then
                    'SI ES CAPTURADO
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                Else

                    Dim ts_cred_cuota As Double = ts_cred.CuotaFija

                    ' A zero fixed fee in the credit table means no credit this period. Any credit
                    ' already accumulated this month is reversed as a negative CRED, e.g.
                    ' accumulated 150 gives -150.
                    If ts_cred_cuota > 0 Then

                        If pPERIODO.Categoria = "SEMANAL" Then
                            If pPERIODO.IsMesFin Then
                                If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    pCONCEPTOS("CRED").Total = ts_cred_cuota - pMANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    ' Same proration as IMP1: the weekly credit owed for the
                                    ' month, net of credit already given, times mes over the
                                    ' divisor days.
                                    pCONCEPTOS("CRED").Total = (ts_cred_cuota - pMANUALES("CRED").AcumuladoMensual) / dias_ajuste_isr_2013 * mes
                                End If
                            End If
                        End If
                        If pPERIODO.Categoria = "QUINCENAL" Then
                            If pPERIODO.IsMesFin Then
                                If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    pCONCEPTOS("CRED").Total = ts_cred_cuota - pMANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (acumulado_mensual_periodo_imss + mes) = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    pCONCEPTOS("CRED").Total = ts_cred_cuota / dias_ajuste_isr_2013 * mes
                                End If
                            End If
                        End If
                    Else
                        pCONCEPTOS("CRED").Total = 0
                        If pMANUALES("CRED").AcumuladoMensual > 0 Then
                            pCONCEPTOS("CRED").Total = pMANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If


                End If

            Else
                ' Without current income both tax and credit are cleared before the net is taken.
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A. An exact zero zeroes both.
            Dim t51 As Double = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total

            If t51 > 0 Then
                pCONCEPTOS("51").Total = t51
                pCONCEPTOS("51A").Total = 0
            Else
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = t51
            End If


            ''20150221 los trabajadores de honorarios deben tener cálculo con las últimas reglas del sat
            ''20150310 solo deben de tener el ispt y este puede ser negativo
            If Not pPERIODO.IsMesFin And pCONCEPTOS("51A").Total <> 0 Then
                ' Outside month end a negative or nonzero 51A is not kept. Both results are
                ' cleared and CRED is set equal to IMP1, so the net for the period becomes zero
                ' and only month end can leave a balance in favour.
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = 0
                pCONCEPTOS("CRED").Total = pCONCEPTOS("IMP1").Total
            End If

            ''20150310 solo deben de tener el ispt y este debe ser proporcional
            If pPERIODO.IsMesFin And pCONCEPTOS("51A").Total < 0 Then
                ' Prorates the month-end negative balance by days, e.g. -280 / 28 * 21 = -210 when
                ' accumulated DVIG + SEPD + current days total 21.
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Total / SecsMes * (pMANUALES("DVIG").AcumuladoMensual + pMANUALES("SEPD").AcumuladoMensual + mes)
            End If


            ' The first nonzero Cap wins and jumps to the label. If every Cap is zero, control
            ' still reaches the label, so 51A is cleared while 51 keeps its computed value.
            If pCONCEPTOS("51").Capturado Then
                If pCONCEPTOS("51").Cap1 <> 0 Then pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1 : GoTo salespromotoriaprom
                If pCONCEPTOS("51").Cap2 <> 0 Then pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2 : GoTo salespromotoriaprom
                If pCONCEPTOS("51").Cap3 <> 0 Then pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3 : GoTo salespromotoriaprom
salespromotoriaprom:
                pCONCEPTOS("51A").Total = 0
            End If

            ' Runs after the 51 override, so a captured 51A clears 51 even when 51 was captured
            ' too.
            If pCONCEPTOS("51A").Capturado Then
                If pCONCEPTOS("51A").Cap1 <> 0 Then pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1 : GoTo salespromotoria
                If pCONCEPTOS("51A").Cap2 <> 0 Then pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2 : GoTo salespromotoria
                If pCONCEPTOS("51A").Cap3 <> 0 Then pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3 : GoTo salespromotoria
salespromotoria:
                pCONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Scales the period's PGR1 to a 30.4166-day month and computes tax, employment subsidy and
    ''' credit on that monthly base. Each result is brought back to the paid days. The net of tax
    ''' minus subsidy and credit goes to "51" or "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO


            Dim Dias_mes_calculo As Double

            ''20190203 editar por enero 2018 las tablas de SA
            Dias_mes_calculo = gPARAMS02.DiasProyecta

            ' ''*** invariable a partir de la información Nominal 2013-2014 ****
            Dias_mes_calculo = 30.4166

            ' With zero paid days, the monthly base is taken as 0 after the overrides below.
            Dim tDiasPagados As Double = pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total
            ' Example: PGR1 1500 over 15 paid days gives 1500 / 15 * 30.4166 = 3041.66 as the
            ' monthly base.
            Dim t01 As Double = pCONCEPTOS("PGR1").Total / tDiasPagados * Dias_mes_calculo 'se manda a 30 dias

            ' The first nonzero Cap replaces PGR1 without checking Capturado, and the monthly base
            ' is recomputed from it.
            If pCONCEPTOS("PGR1").Cap1 <> 0 Then
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                t01 = pCONCEPTOS("PGR1").Total / tDiasPagados * Dias_mes_calculo

            ElseIf pCONCEPTOS("PGR1").Cap2 <> 0 Then
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap2
                t01 = pCONCEPTOS("PGR1").Total / tDiasPagados * Dias_mes_calculo

            ElseIf pCONCEPTOS("PGR1").Cap3 <> 0 Then
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap3
                t01 = pCONCEPTOS("PGR1").Total / tDiasPagados * Dias_mes_calculo

            End If
            If tDiasPagados = 0 Then t01 = 0

            ' The bracket lookups use t01 only after the zero-day reset, so a period with no paid
            ' days reads the rows for a base of 0.
            Dim _ispt = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(t01)
            Dim _subs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(t01)
            Dim _cred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(t01)

            Dim _1A As Double


            Dim _limite_inferior As Double = _ispt.LimiteInferior
            Dim _cuota_fija As Double = _ispt.CuotaFija
            Dim _tasa_excedente As Double = _ispt.Excedente / 100

            _1A = (t01 - _limite_inferior) * _tasa_excedente + _cuota_fija
            ' Monthly tax back to the period, e.g. 300 / 30.4166 * 15 = about 147.95.
            pCONCEPTOS("IMP1").Total = _1A / Dias_mes_calculo * tDiasPagados 'ISPT BRUTO

            ' A captured IMP1 whose three Caps are all zero keeps the computed tax.
            If pCONCEPTOS("IMP1").Capturado Then
                If pCONCEPTOS("IMP1").Cap1 <> 0 Then
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                ElseIf pCONCEPTOS("IMP1").Cap2 <> 0 Then
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap2
                ElseIf pCONCEPTOS("IMP1").Cap3 <> 0 Then
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap3
                End If
            End If

            Dim _limite_inferior_subs As Double = _subs.LimiteInferior
            Dim _cuota_fija_subs As Double = _subs.CuotaFija
            Dim _tasa_excedente_subs As Double = _subs.Excedente / 100

            Dim _1B As Double
            Dim _2B As Double

            ' Subsidy is the excess over the subsidy table's lower limit, times the tax table's
            ' rate and the subsidy table's rate, plus the subsidy fixed fee. The whole is scaled
            ' by gPARAMS02.FactorSubcidio.
            _2B = (((t01 - _limite_inferior_subs) * (_tasa_excedente) * (_tasa_excedente_subs)) + _cuota_fija_subs) * gPARAMS02.FactorSubcidio

            pCONCEPTOS("SUBS").Total = _2B / Dias_mes_calculo * tDiasPagados 'SUBSIDIO
            ' Unscaled subsidy minus the scaled one, prorated to paid days; a FactorSubcidio of 1
            ' makes it 0 and 0.6 leaves 40% here.
            pCONCEPTOS("SUBN").Total = ((((t01 - _limite_inferior_subs) * (_tasa_excedente) * (_tasa_excedente_subs)) + _cuota_fija_subs) - _2B) / Dias_mes_calculo * tDiasPagados 'SUBSIDIO NO PAGADO

            Dim _3B As Double
            _3B = _cred.CuotaFija
            ' Credit is the table's fixed fee prorated to paid days; the first nonzero Cap
            ' replaces it regardless of Capturado.
            pCONCEPTOS("CRED").Total = _3B / Dias_mes_calculo * tDiasPagados 'CREDITO
            If pCONCEPTOS("CRED").Cap1 <> 0 Then
                pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
            ElseIf pCONCEPTOS("CRED").Cap2 <> 0 Then
                pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap2
            ElseIf pCONCEPTOS("CRED").Cap3 <> 0 Then
                pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap3
            End If


            Dim t51 As Double
            ' Unlike d_51_ISPT_ProyectaSUBSMen, the subsidy is subtracted together with the credit
            ' before splitting the net.
            t51 = (pCONCEPTOS("IMP1").Total - (pCONCEPTOS("SUBS").Total + pCONCEPTOS("CRED").Total)) 'saldo a favor?


            If t51 > 0 Then
                pCONCEPTOS("51").Total = t51
                pCONCEPTOS("51A").Total = 0
            Else
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = t51
            End If

            ' Overrides 51 only when captured; 51A is left as computed.
            If pCONCEPTOS("51").Capturado Then
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf pCONCEPTOS("51").Cap2 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf pCONCEPTOS("51").Cap3 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
            End If

            ' 51A Caps apply without a Capturado check and do not clear 51.
            If pCONCEPTOS("51A").Cap1 <> 0 Then
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
            ElseIf pCONCEPTOS("51A").Cap2 <> 0 Then
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
            ElseIf pCONCEPTOS("51A").Cap3 <> 0 Then
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '20150502 no capturable, isr art 113 , para trabajadores sin subsidio al empleo
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'declaraciones
        Dim t1 As New CLS_IMPUESTOS()
        ' t1 holds the tax on the plain 30-day salary. t2 and t3 each hold the tax on that salary
        ' plus a 30-day share of one extra payment, so their difference over the share gives a
        ' marginal rate for that payment. t3 is recomputed before each use.
        Dim t2 As New CLS_IMPUESTOS()
        Dim t3 As New CLS_IMPUESTOS()

        Try

            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dias_proyecta As Integer
            Dim salario_base As Double
            Dim base_isr As Double

            Dim impuesto_prima_vacacional As Double = 0
            Dim impuesto_prima_dominical As Double = 0
            Dim impuesto_bono As Double = 0
            Dim impuesto_otros As Double = 0
            Dim impuesto_incapacidad As Double = 0
            Dim impuesto_faltas As Double

            ' Fixed 30-day month, e.g. SueldoDiario 300 gives a 9000 base.
            dias_proyecta = 30
            salario_base = mTRABAJADOR.SueldoDiario * dias_proyecta

            'Tablas
            t1.CalculoReglamento113_(salario_base)

            Dim t45 As Double

            Dim deltaPV As Double
            Dim deltaPD As Double
            Dim deltaB As Double
            Dim deltaI As Double
            Dim deltaF As Double

            ' Example for a concept under Reglamento 86: taxable 3650 gives 3650 / 365 * 30 = 300
            ' a month. If tax on 9300 is 30 above tax on 9000, the rate is 0.1 and the whole 3650
            ' is taxed 365.
            If pCONCEPTOS("30").Reglamento = 86 Then

                ''si esta capturado el monto razon con la diferencia de dias entre proyecta y dias de prima
                If pCONCEPTOS("51B").Capturado Then

                    ' A captured 51B takes Cap1 as the vacation-premium tax directly.
                    impuesto_prima_vacacional = pCONCEPTOS("51B").Cap1

                    '20150706 condicionada a terminacion laboral, pago indemnizacion, pago ano nuevo, y pago navidad
                ElseIf pCONCEPTOS("51D").Capturado Then

                    ' A captured 51D supplies the amount only when Cap3 is 1; otherwise the
                    ' vacation-premium tax stays 0.
                    If pCONCEPTOS("51D").Cap3 = 1 Then
                        impuesto_prima_vacacional = pCONCEPTOS("51D").Cap1
                    End If

                Else
                    ' Only the taxable part is rated: Total minus the exempt EX30.
                    deltaPV = pCONCEPTOS("30").Total - pCONCEPTOS("EX30").Total
                    Dim deltaPV_mes As Double = deltaPV / 365 * dias_proyecta

                    Dim base_isr45 As Double = salario_base + deltaPV_mes

                    'tablas
                    t2.CalculoReglamento113_(base_isr45)

                    Dim difen_ispt45 = t2.ISPT - t1.ISPT

                    ' Guards the rate division; no taxable extra means no extra tax.
                    If deltaPV_mes <> 0 Then

                        Dim _TASA_DELTA = difen_ispt45 / deltaPV_mes
                        impuesto_prima_vacacional = deltaPV * _TASA_DELTA

                    Else

                        impuesto_prima_vacacional = 0

                    End If

                End If

            Else
                impuesto_prima_vacacional = 0
            End If


            ' Sunday premium follows the same method with its exempt EX21 removed.
            If pCONCEPTOS("21").Reglamento = 86 Then

                deltaPD = pCONCEPTOS("21").Total - pCONCEPTOS("EX21").Total
                Dim deltaPD_mes As Double = deltaPD / 365 * dias_proyecta

                Dim base_isr45 As Double = salario_base + deltaPD_mes

                'tablas
                t3.CalculoReglamento113_(base_isr45)

                Dim difen_ispt45 = t3.ISPT - t1.ISPT


                If deltaPD_mes <> 0 Then

                    Dim _TASA_DELTA = difen_ispt45 / deltaPD_mes
                    impuesto_prima_dominical = deltaPD * _TASA_DELTA

                Else

                    impuesto_prima_dominical = 0

                End If

            Else
                impuesto_prima_dominical = 0
            End If

            If pCONCEPTOS("29").Reglamento = 86 Then

                ' The bonus is rated on its whole Total, with no exempt part taken off.
                deltaB = pCONCEPTOS("29").Total
                Dim deltaB_mes As Double = deltaB / 365 * dias_proyecta

                Dim base_isr45 As Double = salario_base + deltaB_mes

                'tablas
                t3.CalculoReglamento113_(base_isr45)

                Dim difen_ispt45 = t3.ISPT - t1.ISPT


                If deltaB_mes <> 0 Then

                    Dim _TASA_DELTA = difen_ispt45 / deltaB_mes
                    impuesto_bono = deltaB * _TASA_DELTA

                Else

                    impuesto_bono = 0

                End If

            Else
                impuesto_bono = 0
            End If

            If pCONCEPTOS("16A").Reglamento = 86 Then

                ' Same marginal-rate method applied to the whole Total of 16A.
                deltaI = pCONCEPTOS("16A").Total
                Dim deltaI_mes As Double = deltaI / 365 * dias_proyecta

                Dim base_isr45 As Double = salario_base + deltaI_mes

                'tablas
                t3.CalculoReglamento113_(base_isr45)

                Dim difen_ispt45 = t3.ISPT - t1.ISPT

                If deltaI_mes <> 0 Then

                    Dim _TASA_DELTA = difen_ispt45 / deltaI_mes
                    impuesto_incapacidad = deltaI * _TASA_DELTA

                Else

                    impuesto_incapacidad = 0

                End If

            Else
                impuesto_incapacidad = 0
            End If

            If pCONCEPTOS("29B").Reglamento = 86 Then

                ' Same marginal-rate method applied to the whole Total of 29B.
                deltaF = pCONCEPTOS("29B").Total
                Dim deltaF_mes As Double = deltaF / 365 * dias_proyecta

                Dim base_isr45 As Double = salario_base + deltaF_mes

                'tablas
                t3.CalculoReglamento113_(base_isr45)

                Dim difen_ispt45 = t3.ISPT - t1.ISPT

                If deltaF_mes <> 0 Then
                    Dim _TASA_DELTA = difen_ispt45 / deltaF_mes
                    impuesto_faltas = deltaF * _TASA_DELTA

                Else
                    impuesto_faltas = 0
                End If

            Else
                impuesto_faltas = 0
            End If

            If pCONCEPTOS("51B").Capturado Then
                pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap1
            Else
                ' Sums every extra tax, impuesto_otros staying 0 here, and floors the result at
                ' zero when the rates come out negative.
                pCONCEPTOS("51B").Total = impuesto_prima_vacacional + impuesto_prima_dominical + impuesto_bono + impuesto_otros + impuesto_incapacidad + impuesto_faltas
                If pCONCEPTOS("51B").Total < 0 Then pCONCEPTOS("51B").Total = 0
            End If

            ' In special periods that are not IsEspecial2, the regular tax concepts are cleared so
            ' only 51B carries tax.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                pCONCEPTOS("51A").Total = 0
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_GALMETOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>Art 79 Bases de calculo de ptu para trabajadores 
    ''' que no participan en la agricultura, ni enla ganderia</summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Computes 51C as PGR3 times the average tax rate of a full month of salary. The month
        ' length is that of FechaInicial, e.g. 28 days at 300 gives 8400. ISPT 840 gives ft 0.1,
        ' so PGR3 5000 yields 500.
        Dim ft As Double = 0.0
        Dim t1 As New CLS_IMPUESTOS()

        Try

            With mCONCEPTOS("51C")

                ' When captured, the first nonzero Cap wins and all-zero Caps give 0.
                If .Capturado Then 'normal

                    If .Cap1 <> 0 Then

                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If

                Else

                    '...calcular
                    Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim SD_ As Double = mTRABAJADOR.SueldoDiario * DiasDelMes

                    t1.CalculoReglamento113_(SD_)

                    ft = t1.ISPT / SD_

                    Dim br As Double = mCONCEPTOS("PGR3").Total

                    Dim t1B45 As Double = br * ft

                    .Total = t1B45

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Only a captured 51D is changed: Cap3 of 0 uses Cap1, any other Cap3 sets a token 0.01. An
    ''' uncaptured 51D keeps its Total.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("51D")

                If .Capturado Then

                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                   
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero Cap sets 51B regardless of Capturado; all-zero Caps leave the Total
    ''' unchanged.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If pCONCEPTOS("51B").Cap1 <> 0 Then
                pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap1
            ElseIf pCONCEPTOS("51B").Cap2 <> 0 Then
                pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap2
            ElseIf pCONCEPTOS("51B").Cap3 <> 0 Then
                pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1 or 0. Otherwise each 51C balance adds its instalment to Total, or
    ''' its whole balance when that is smaller. Example: Saldo 500 with Descuento 200 adds 200 and
    ''' leaves 300; Saldo 150 adds 150 and leaves 0.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS Is Nothing = False Then
                    Dim _PRESTAMO As Double
                    Dim _SALDO As CLS_SALDOS
                    Dim _CONCEPTO As CLS_CONCEPTO
                    For Each _SALDO In mSALDOS
                        If _SALDO.ClaveConcepto = "51C" Then
                            _PRESTAMO = _SALDO.Saldo - _SALDO.Descuento
                            _CONCEPTO = mCONCEPTOS("51C")
                            ' += adds onto the existing Total, so several matching balances
                            ' accumulate, while Saldo below keeps only the last one's remainder.
                            _CONCEPTO.Total += IIf(_PRESTAMO > 0, _SALDO.Descuento, _SALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(_PRESTAMO > 0, _PRESTAMO, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' The first nonzero Cap sets 51E regardless of Capturado; all-zero Caps leave the
                ' Total unchanged.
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

    ''''''''Simulación del ISR (art 142 ''''''''''' 28 de febrero 2016
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Only a captured value changes the Total; Exento and Gravado are cleared on every
                ' call.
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
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Same pattern as 51B: captured Cap1 becomes the Total, and Exento and Gravado are
                ' always reset to 0.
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
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' Unlike d_51D_AjusteAnualIspt, a captured Cap1 is copied whatever Cap3 holds.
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
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' Captured Cap1 becomes the Total; Exento and Gravado are always reset to 0.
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
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Flat 10% of 01A with no capture override, e.g. 10000 gives 1000.
            Dim basee As Double = pCONCEPTOS("01A").Total
            Dim isr As Double = basee * 0.1
            pCONCEPTOS("51G").Total = isr

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function


    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' Captured Cap1 becomes the Total; Exento and Gravado are always reset to 0.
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

#End Region


End Class
