' Payroll concept formulas for food vouchers and their complement, incapacity subsidy, manual
' adjustments, and the ISR adjustment and withholding. Each method reads day counters (DVIG, DVAC,
' SEPD, DPEND, DAUS, DIASO and others) and captured values (Capturado, Cap1 to Cap3) from the
' period's concept collection, and month-to-date amounts from the AcumuladoMensual of mANUALES.
' Each method writes Total, Exento and Gravado back into the same collection. p_45_ValesDespensa
' adds to PSGR, and p_50 and p_56B add to PGR1; d_51_ISPT_ reads both as its taxable base, so
' amounts added after it runs are not in that period's tax. Every method catches its own exception
' and shows it in a message box, so a failure leaves whatever was already written.
Imports LORVAVEX.ESPIRIT
Imports CapaNegocios

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

#Region "FORMULAS"

    ''' <summary>
    ''' Computes concept 45 (vouchers) from either a captured amount or company- and
    ''' category-specific rules, splits it into exempt and taxable parts, and mirrors the exempt
    ''' part into 49 and EX49.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mPERIODO
                Dim f_a_pagar As Double
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim b_bono_gratificacion As Double

                        ' Payable days in this period are the sum of the day counters; absences
                        ' and DIASO are applied on the next line.
                        f_a_pagar = .Item("DVIG").Total + _
                                    .Item("DVAC").Total + _
                                    .Item("SEPD").Total + _
                                    .Item("DPEND").Total

                        ' Subtracting (DAUS - DIASO) removes absences and adds DIASO back; for
                        ' example, 15 - (2 - 1) gives 14.
                        f_a_pagar -= .Item("DAUS").Total - .Item("DIASO").Total


                        ' For a hire date inside the period, the day count is replaced with
                        ' calendar days from hire to period end, inclusive, and absences are
                        ' ignored. For example, hire on the 10th and period end on the 15th gives
                        ' 5 + 1 = 6.
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            f_a_pagar = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If


                        b_bono_gratificacion = mANUALES.Item("DVIG").AcumuladoMensual + _
                                               mANUALES.Item("DVAC").AcumuladoMensual + _
                                               mANUALES.Item("SEPD").AcumuladoMensual + _
                                               mANUALES.Item("DPEND").AcumuladoMensual

                        b_bono_gratificacion -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                        Dim f_quincenal As Double = f_a_pagar + b_bono_gratificacion

                        '-----------------------------------------------------------------------------------
                        Dim a_total_63 As Double
                        Dim Porcentaje_Maximo_Exento As Double
                        Dim m_excento As Double
                        ' Days of the month that contains the period start; the branches for
                        ' companies 009, 006 and 003 use it to turn a monthly figure into a daily
                        ' one.
                        Dim f_dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim importe_meta As Double
                        Dim umaDiario As Double
                        Dim smDF As Double
                        Dim Maximo_Exento As Double
                        Dim Importe_Maximo_Vales_Despensa As Double

                        ' Two separate flags pick the base: the string AplicaUma = "SI" sets the
                        ' voucher ceiling base, and the boolean Exento_UMA sets the base for the
                        ' exemption limit.
                        umaDiario = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        smDF = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Amount ceiling, applied only on the automatic path: the daily base times
                        ' 15 plus DPEND days. For example, a base of 100 and 2 DPEND days give
                        ' 1700.
                        Importe_Maximo_Vales_Despensa = umaDiario * (15 + .Item("DPEND").Total)

                        ' Monthly exemption limit is 30 daily bases, minus exempt amounts already
                        ' recorded this month under EX49. It is clamped at zero, so later periods
                        ' in a month get only the remainder.
                        Maximo_Exento = smDF * 30
                        Maximo_Exento -= mANUALES.Item("EX49").AcumuladoMensual

                        Maximo_Exento = IIf(Maximo_Exento <= 0, 0, Maximo_Exento)

                        a_total_63 = 0

                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                a_total_63 = .Item("45").Cap1
                            Else
                                a_total_63 = 0
                            End If

                            If a_total_63 > Maximo_Exento Then
                                m_excento = Maximo_Exento
                            Else
                                m_excento = a_total_63
                            End If

                        Else
                            ' Automatic path: category "S" workers in companies outside the five
                            ' listed ones get daily wage × payable days × the ValesDespensaSp
                            ' factor. The five listed companies use their own rules below.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If mTRABAJADOR.ClaveCompania.Trim <> "009" And _
                                       mTRABAJADOR.ClaveCompania.Trim <> "012" And _
                                       mTRABAJADOR.ClaveCompania.Trim <> "002" And _
                                       mTRABAJADOR.ClaveCompania.Trim <> "003" And _
                                       mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                                    Porcentaje_Maximo_Exento = gPARAMS02.ValesDespensaSp
                                    a_total_63 = mTRABAJADOR.SueldoDiario * f_a_pagar * Porcentaje_Maximo_Exento
                                Else
                                    '30085 SPB
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                        ' Company 009 spreads a fixed monthly figure over the
                                        ' month's days. For example, 135 / 30 × 15 days = 67.5.
                                        ' For SNB, the next rule uses 350 the same way.
                                        a_total_63 = ((135 / f_dias_mes) * f_a_pagar)
                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                        a_total_63 = ((350 / f_dias_mes) * f_a_pagar)
                                    End If

                                    '30313
                                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                        ' Company 012 prorates the ValesDespensaSc parameter by
                                        ' the period length and multiplies it by payable days plus
                                        ' DIASO.
                                        a_total_63 = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * (f_a_pagar + .Item("DIASO").Total)
                                    End If

                                    '31003
                                    If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                        ' Company 006 at month end pays the remainder of a monthly
                                        ' target of 250 after the amount of 45 already paid this
                                        ' month, prorated over the month-to-date days.
                                        importe_meta = (250 - mANUALES.Item("45").AcumuladoMensual)
                                        a_total_63 = (importe_meta / f_dias_mes * f_quincenal) + (.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                                    End If

                                    '13003
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And f_quincenal >= 21 Then
                                        ' Company 002 at month end pays a flat amount by factor
                                        ' type. The SPA test accepts exactly 21 days (>=), while
                                        ' the SNA test below needs more than 21 (>).
                                        a_total_63 = 440
                                    End If

                                    '13004
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And f_quincenal > 21 Then
                                        a_total_63 = 470
                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                                        a_total_63 = (530 / f_dias_mes * f_quincenal)
                                    End If
                                End If
                            Else
                                ' Workers outside category "S" get daily wage × (payable days +
                                ' DIASO) × the ValesDespensaCp factor. Company 009 instead uses a
                                ' fixed 8% of wage per payable day; for example, 500 × 0.08 × 15 =
                                ' 600.
                                If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                    Porcentaje_Maximo_Exento = gPARAMS02.ValesDespensaCp
                                    a_total_63 = mTRABAJADOR.SueldoDiario * (f_a_pagar + .Item("DIASO").Total) * Porcentaje_Maximo_Exento
                                ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    a_total_63 = mTRABAJADOR.SueldoDiario * 0.08 * f_a_pagar
                                End If
                            End If

                            If a_total_63 > Importe_Maximo_Vales_Despensa Then
                                a_total_63 = Importe_Maximo_Vales_Despensa
                            End If

                            If a_total_63 > Maximo_Exento Then
                                m_excento = Maximo_Exento
                            Else
                                m_excento = a_total_63
                            End If
                        End If

                        ' Results are written only for a positive amount. With zero, the earlier
                        ' values of 45, 49, EX49 and PSGR are left as they were.
                        If a_total_63 > 0 Then
                            .Item("45").Total = a_total_63

                            .Item("45").Exento = m_excento
                            .Item("49").Total = m_excento
                            .Item("EX49").Total = m_excento
                            ' PSGR is added to, not set: each call adds the taxable part (Total -
                            ' Exento) again. For example, 1000 with 700 exempt adds 300.
                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so the failing worker can be found in a
            ' batch run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A from a captured monthly amount prorated by days, or automatically for
    ''' company 006 category "C". All of it is taxable, and nothing is added to PGR1 or PSGR.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Reset first, so any company, branch or category combination that matches no rule
                ' below ends with a total of 0.
                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                Dim f_dias_mes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim f_acumulada As Double
                Dim f_mensual As Double
                Dim f_quincenal As Double

                ' Days in this period: day counters minus absences plus DIASO. Unlike p_45, no
                ' hire-date override is applied.
                f_acumulada = .Item("DVIG").Total + _
                              .Item("DVAC").Total + _
                              .Item("SEPD").Total + _
                              .Item("DPEND").Total


                f_acumulada -= .Item("DAUS").Total
                f_acumulada += .Item("DIASO").Total

                f_mensual = mANUALES.Item("DVIG").AcumuladoMensual + _
                           mANUALES.Item("DVAC").AcumuladoMensual + _
                           mANUALES.Item("SEPD").AcumuladoMensual + _
                           mANUALES.Item("DPEND").AcumuladoMensual

                f_mensual -= mANUALES.Item("DAUS").AcumuladoMensual
                f_mensual += mANUALES.Item("DIASO").AcumuladoMensual

                f_quincenal = f_acumulada + f_mensual

                Dim umaDiario As Double
                Dim Maximo_Exento As Double

                umaDiario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Maximo_Exento = umaDiario * f_acumulada

                ' Captured Cap1 is treated as a monthly amount. Category "C" divides it by 30, and
                ' other categories divide by the real month length. For example, 600 over 15 days
                ' gives 300 for "C" and about 290.32 in a 31-day month.
                If .Item("45A").Capturado Then
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or
                       mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * f_acumulada
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / f_dias_mes) * f_acumulada
                        End If

                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * f_acumulada
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / f_dias_mes) * f_acumulada
                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * f_acumulada
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / f_dias_mes) * f_acumulada
                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or
                       mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * f_acumulada
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / f_dias_mes) * f_acumulada
                        End If
                    End If

                    ' For company 006, only category "S" is prorated from the capture; category
                    ' "C" is covered by the automatic rule below.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / f_dias_mes) * f_acumulada
                        End If
                    End If

                Else        'Formulas Automaticas
                    '31003
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        ' 10% of the daily wage per day, capped at daily base × days and rounded
                        ' to whole units. For example, wage 1200 over 15 days gives 1800; a base
                        ' of 100 caps it at 1500.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            umaDiario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Maximo_Exento = umaDiario * f_acumulada
                            Maximo_Exento = Math.Round(Maximo_Exento, 0)

                            .Item("45A").Total = (mTRABAJADOR.SueldoDiario) * (0.1) * f_acumulada
                            If .Item("45A").Total > Maximo_Exento Then
                                .Item("45A").Total = Maximo_Exento
                            End If
                        End If
                    End If


                End If

                ' Exento is always 0 here, so Gravado equals the full total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46 from one of three captures. Its tax treatment depends on the global
    ''' Subsidio_Incap setting.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' A setting of 0 turns the concept off, and the method returns without touching
                ' 46.
                If gPARAMS02.Subsidio_Incap = 0 Then
                    Exit Function
                End If

                ' Captures are tested in order and the first nonzero one wins. Cap1 is days paid
                ' at 40% of the daily wage (wage 500 × 0.4 × 3 days = 600). Cap2 is days at the
                ' full wage. Cap3 is a fixed amount. If all three are zero, Total keeps its value.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' Setting 1 makes the total fully taxable and setting 2 makes it fully exempt; any
                ' other value leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first nonzero capture into concept 50, adds it to the PGR1 taxable base and marks
    ''' it fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Added even when no capture is set, so the existing Total of 50 goes into PGR1.
                ' Each call adds it again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-precedence rule as p_50 applied to 56B, including the addition to PGR1 on every
    ''' call.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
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
    ''' A captured 890Z takes Cap1 as its total; if not captured, Total stays as it is. Exento and
    ''' Gravado are not touched.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS.Item("890Z").Capturado Then
                        mCONCEPTOS.Item("890Z").Total = mCONCEPTOS.Item("890Z").Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_890Z_AJUSTE_ for the 590Z concept.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS.Item("590Z").Capturado Then
                        mCONCEPTOS.Item("590Z").Total = mCONCEPTOS.Item("590Z").Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B, the extra ISR for 08A, 31 and 31A when their Reglamento is 86. Each amount is
    ''' spread as a monthly portion, the tax on salary plus that portion is compared with the tax on
    ''' salary alone, and the resulting rate is applied to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                Dim dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim salario_mensual As Double

                Dim montototal31 As Double
                Dim montototal31diario As Double
                Dim montototal31mensual As Double
                Dim montototal08A As Double
                Dim montototal08Adiario As Double
                Dim montototal08Amensual As Double
                Dim a_ajuste_mensual As Double
                Dim factorAjusteMensual As Double
                Dim montoAjusteMensual As Double
                Dim montoAjusteMensual31 As Double

                Dim ImpPtu As New CLS_IMPUESTOS
                Dim ImpPtuMensual As New CLS_IMPUESTOS
                Dim ImpPtuAc As New CLS_IMPUESTOS

                ' A 30-day month of daily wage is the baseline. ImpPtu holds its tax, and each
                ' item's result on ImpPtuMensual is compared with it.
                salario_mensual = mTRABAJADOR.SueldoDiario * 30

                montoAjusteMensual31 = 0
                montoAjusteMensual = 0

                ImpPtu.CalculoReglamento113SinSubsEmp_(salario_mensual)

                ' A captured 51B overrides the whole computation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'PTU
                    If .Item("08A").Reglamento = 86 Then
                        montototal08A = .Item("08A").Total
                        montototal08Adiario = (montototal08A / 365) * 30.4
                        montototal08Amensual = salario_mensual + montototal08Adiario
                        ImpPtuMensual.CalculoReglamento113SinSubsEmp_(montototal08Amensual)
                        a_ajuste_mensual = ImpPtuMensual.ISPT - ImpPtu.ISPT

                        ' The zero check avoids dividing by a zero portion when the item's total
                        ' is 0.
                        If montototal08Adiario <> 0 Then

                            factorAjusteMensual = a_ajuste_mensual / montototal08Adiario
                            montoAjusteMensual = montototal08A * factorAjusteMensual

                        Else
                            montoAjusteMensual = 0
                        End If
                    Else
                        montoAjusteMensual = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31, only the taxable part (Total minus the exempt EX31) is
                        ' used; 31A below uses its full Total.
                        montototal31 = .Item("31").Total - .Item("EX31").Total
                        montototal31diario = (montototal31 / 365) * 30.4
                        montototal31mensual = salario_mensual + montototal31diario
                        ' ImpPtuMensual is reused for each item, so its ISPT must be read right
                        ' after each call, before the next item recalculates it.
                        ImpPtuMensual.CalculoReglamento113SinSubsEmp_(montototal31mensual)
                        a_ajuste_mensual = ImpPtuMensual.ISPT - ImpPtu.ISPT

                        If montototal31diario <> 0 Then
                            factorAjusteMensual = a_ajuste_mensual / montototal31diario
                            montoAjusteMensual31 += montototal31 * factorAjusteMensual
                        Else
                            montoAjusteMensual31 += 0
                        End If
                    Else
                        montoAjusteMensual31 += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        montototal31 = .Item("31A").Total
                        montototal31diario = (montototal31 / 365) * 30.4
                        montototal31mensual = salario_mensual + montototal31diario
                        ImpPtuMensual.CalculoReglamento113SinSubsEmp_(montototal31mensual)
                        a_ajuste_mensual = ImpPtuMensual.ISPT - ImpPtu.ISPT

                        If montototal31diario <> 0 Then
                            factorAjusteMensual = a_ajuste_mensual / montototal31diario
                            montoAjusteMensual31 += montototal31 * factorAjusteMensual
                        Else
                            montoAjusteMensual31 += 0
                        End If
                    Else
                        montoAjusteMensual31 += 0
                    End If

                    ' Item adjustments are summed, and a negative sum is clamped to 0.
                    .Item("51B").Total = montoAjusteMensual31 + montoAjusteMensual
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable entry point that delegates the whole ISR calculation to
    ''' CalculaISRNominaSegunTabla, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes ISR withholding (51) or a negative credit balance (51A) from the PGR1 and PSGR
    ''' taxable totals. At month end it uses actual monthly figures; in other periods it projects to
    ''' DiasProyecta days and scales back. A month-end refund rule follows, and manual captures are
    ''' applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim Impuesto_Total_200 As Double
                    Dim Limite_Inferior_200 As Double
                    Dim Cuota_Fija_200 As Double
                    Dim z_porcentaje_200 As Double

                    Dim Credito_Total_210 As Double

                    Dim f_dias_proyeccion As Double = gPARAMS02.DiasProyecta

                    Dim Dias_Cotizados As Double

                    Dim DiasTrabajados As Double
                    Dim DiasTrabajadosAcumulados As Double
                    Dim DiasTrabajadosMensuales As Double

                    ' Days worked include DIASC and subtract DAUS. Unlike the voucher formulas,
                    ' DIASO is not added.
                    DiasTrabajados = .Item("DVIG").Total + _
                                      .Item("SEPD").Total + _
                                      .Item("DPEND").Total + _
                                      .Item("DVAC").Total + _
                                      .Item("DIASC").Total

                    DiasTrabajados -= .Item("DAUS").Total

                    DiasTrabajadosMensuales = mANUALES.Item("DVIG").AcumuladoMensual + _
                                              mANUALES.Item("SEPD").AcumuladoMensual + _
                                              mANUALES.Item("DPEND").AcumuladoMensual + _
                                              mANUALES.Item("DVAC").AcumuladoMensual + _
                                              mANUALES.Item("DIASC").AcumuladoMensual

                    DiasTrabajadosMensuales -= mANUALES.Item("DAUS").AcumuladoMensual


                    DiasTrabajadosAcumulados = DiasTrabajados + DiasTrabajadosMensuales

                    ' Tax and credit are computed only when this period has taxable income;
                    ' otherwise IMP1, SUBS and CRED are zeroed.
                    If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then
                        If mPERIODO.IsMesFin Then
                            ' Despite its name, Dias_Cotizados holds an income amount: at month
                            ' end it is the month's whole taxable total, current period plus
                            ' earlier periods.
                            Dias_Cotizados = IIf(DiasTrabajados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                        Else
                            ' Outside month end, month-to-date income is projected. For example,
                            ' 6000 over 15 days with a projection of 30.4 gives 12160. IIf
                            ' evaluates both branches, so with zero days the Double division
                            ' yields infinity or NaN instead of an exception, and 0 is chosen.
                            Dias_Cotizados = IIf(DiasTrabajados > 0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasTrabajados * f_dias_proyeccion), 0)
                        End If

                        ' A captured PGR1 replaces both the PGR1 total and the base directly, with
                        ' no projection.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Dias_Cotizados = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            Dias_Cotizados = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            Dias_Cotizados = .Item("PGR1").Total
                        End If

                        Dim Linea_113 As CLS_TABLAS_IMPUESTOS
                        Dim Linea_114 As CLS_TABLAS_IMPUESTOS
                        Dim Linea_115 As CLS_TABLAS_IMPUESTOS

                        Linea_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Dias_Cotizados)
                        Linea_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Dias_Cotizados)
                        Linea_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Dias_Cotizados)

                        ' Tax = (base - lower limit) × marginal rate + fixed fee. For example,
                        ' base 10000, lower limit 7000, Excedente 10 and fee 300 give 600.
                        Limite_Inferior_200 = Linea_113.LimiteInferior
                        Cuota_Fija_200 = Linea_113.CuotaFija
                        z_porcentaje_200 = Linea_113.Excedente / 100

                        '----------------------------------------------------------------
                        '----------------------------------------------------------------
                        Impuesto_Total_200 = (Dias_Cotizados - Limite_Inferior_200) * z_porcentaje_200 + Cuota_Fija_200
                        If mPERIODO.IsMesFin Then
                            ' At month end the tax already withheld this month is subtracted.
                            ' Otherwise the projected tax is scaled back, tax / DiasProyecta ×
                            ' days worked, which can make IMP1 negative at month end.
                            Impuesto_Total_200 -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            Impuesto_Total_200 = (Impuesto_Total_200 / f_dias_proyeccion) * DiasTrabajados
                        End If

                        .Item("IMP1").Total = Impuesto_Total_200

                        If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                        .Item("SUBS").Total = 0

                        ' The credit is the fixed amount from table 115. At month end the credit
                        ' already granted is subtracted and the rest is prorated by period length;
                        ' otherwise it is prorated by the projection days.
                        Credito_Total_210 = Linea_115.CuotaFija

                        If mPERIODO.IsMesFin Then
                            Credito_Total_210 -= mANUALES.Item("CRED").AcumuladoMensual
                            Credito_Total_210 = (Credito_Total_210 / mPERIODO.Dias) * DiasTrabajados
                        Else
                            Credito_Total_210 = (Credito_Total_210 / f_dias_proyeccion) * DiasTrabajados
                        End If

                        .Item("CRED").Total = Credito_Total_210

                        If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    '-------------------------------------------------------------
                    Dim Impuesto_Menos_Credito_Todo As Double


                    ' A positive result becomes withholding in 51, and a negative one goes to 51A
                    ' as a negative amount. A result of exactly 0 changes neither.
                    Impuesto_Menos_Credito_Todo = .Item("IMP1").Total - .Item("CRED").Total

                    '-------------------------------------------------------------
                    'CALCULO DEL ISR DEFINITIVO
                    If Impuesto_Menos_Credito_Todo > 0 Then
                        .Item("51").Total = Impuesto_Menos_Credito_Todo
                        .Item("51A").Total = 0
                    ElseIf Impuesto_Menos_Credito_Todo < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Impuesto_Menos_Credito_Todo
                    End If

                    'CALCULO DEL IMSS MES COMPLETO
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        ' Payable days for the month: current plus month-to-date counters, minus
                        ' absences and incapacity days. IIf takes the absolute value of incapacity
                        ' days whatever their stored sign.
                        Dim dias_mes_quincena As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Dias_Pagar_IMSS As Double = 0
                        Dias_Pagar_IMSS += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        Dias_Pagar_IMSS -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                        Dias_Pagar_IMSS += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        Dias_Pagar_IMSS -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                        ' Negative month-end tax for a worker with Aplica_Dev_ISR goes to 800 as a
                        ' positive refund. 51A becomes the credit prorated over payable days. For
                        ' example, CRED 300 in a 31-day month with 31 payable days gives -300.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / dias_mes_quincena) * Dias_Pagar_IMSS * -1

                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' Without Aplica_Dev_ISR, a negative month-end tax is discarded and
                            ' all tax, credit and result concepts are zeroed.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If

                    'AJUSTE MANUAL
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0

                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1

                    End If


                End With
            End With

        Catch ex As Exception
            ' The label reads d_51_ISR_, not the method name, when searching for this message.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region


End Class
