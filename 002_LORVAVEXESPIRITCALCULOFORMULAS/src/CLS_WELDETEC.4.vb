' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by codes such as "44", "EX44", "PGR1", "IMP1", "CRED", "51", "51A" and
' "51B". Each method works only through side effects on those entries and returns no value. Order
' matters because methods share entries: p_44 assigns EX44 and p_44A adds to it; p_50 adds to
' PGR1, which both ISPT methods read; and several methods write 51B. Every method catches its own
' exceptions and shows them in a message box, so the calculation carries on with whatever values
' were already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO


    ''' <summary>
    ''' PERCEPCIONESP01P01 DEVOLUCION DEL FONDO
    ''' </summary>
    ''' <param name="mTRABAJADOR "></param>
    ''' <param name="mPERIODO "></param>
    ''' <param name="mCONCEPTOS "></param>
    ''' <param name="mANUALES "></param>
    ''' <param name="mSALDOS "></param>
    ''' <returns></returns>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Total takes the first nonzero captured value in the order Cap1, Cap2, Cap3, and is 0 if
        ' the concept is captured but all three are zero.
        Try

            With mANUALES
                With mCONCEPTOS.Item("44")
                    If .Capturado = True Then
                        'LCAPI
                        If (.Cap1 <> 0) Then
                            .Total = .Cap1
                        ElseIf (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else : .Total = 0
                        End If
                    Else
                        ' With no capture, the amount returned is the balance stored under "54".
                        ' If that balance entry is missing, Total keeps whatever value it already
                        ' had.
                        If Not (mSALDOS("54") Is Nothing) Then
                            .Total = mSALDOS("54").Saldo
                        End If

                    End If
                    ' The whole amount is exempt, so Gravado always comes out as 0.
                    .Exento = .Total
                    .Gravado = .Total - .Exento

                    ' EX44 is assigned here, not added to. p_44A then adds its own exempt amount,
                    ' so this method must run first or the company part would be lost.
                    mCONCEPTOS("EX44").Total = .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERCEPCIONESP01P02 (249) DEVOLUCION DEL FONDO EMPRESA
    ''' </summary>
    ''' <param name="mTRABAJADOR "></param>
    ''' <param name="mPERIODO "></param>
    ''' <param name="mCONCEPTOS "></param>
    ''' <param name="mANUALES "></param>
    ''' <param name="mSALDOS "></param>
    ''' <returns></returns>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Works like p_44_DevolucionFondoAhorroTrabajador but uses concept "44A" and balance
        ' "54A".
        Try

            With mANUALES
                With mCONCEPTOS.Item("44A")
                    If .Capturado = True Then
                        'LCAPI
                        If (.Cap1 <> 0) Then
                            .Total = .Cap1
                        ElseIf (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else : .Total = 0
                        End If
                    Else
                        If Not (mSALDOS("54A") Is Nothing) Then
                            .Total = mSALDOS("54A").Saldo
                        End If
                    End If
                    .Exento = .Total
                    .Gravado = .Total - .Exento

                    ' Adds to the EX44 value set by p_44. For example, 1,000 from the worker fund
                    ' plus 800 from the company fund leaves EX44 at 1,800.
                    With mCONCEPTOS("EX44")
                        .Total += mCONCEPTOS.Item("44A").Exento

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 40 VALES DESPENSA   NUEVA VERSION 2015
    ''' </summary>
    ''' <param name="mTRABAJADOR "></param>
    ''' <param name="mPERIODO "></param>
    ''' <param name="mCONCEPTOS "></param>
    ''' <returns></returns>
    Public Overridable Function p_45_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vouchers are computed only in the month-end period. In any other period, concept 45 is
        ' set to 0 and its Exento, Gravado and EX49 are left unchanged.
        Try
            With mCONCEPTOS
                Dim dias_laborados As Double
                Dim Dias_Mes As Double

                ' Days worked add this period's DVIG, DVAC, DPEND and DPXP to the worker's earlier
                ' DVIG and DVAC, so they cover the whole month.
                If mPERIODO.IsMesFin Then
                    'SUMA DE TODO LO PAGADO Y ACUMULADO
                    dias_laborados = ( _
                                      .Item("DVIG").Total() + _
                                      .Item("DVAC").Total + _
                                      mTRABAJADOR.DVIG_anterior + _
                                      mTRABAJADOR.DVAC_anterior + _
                                      .Item("DPEND").Total + _
                                      .Item("DPXP").Total _
                                    )

                    Dim ValesDespensaExentosDiarios As Double
                    ' The daily exempt cap is the UMA daily value when Aplica_Uma is exactly "SI";
                    ' for any other text it is the minimum wage.
                    ValesDespensaExentosDiarios = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ValesDespensaExentosMensual As Double
                    ValesDespensaExentosMensual = ValesDespensaExentosDiarios * 15.2

                    ValesDespensaExentosMensual = Math.Round(ValesDespensaExentosMensual, 0)


                    ' A captured 45 takes its amount from Cap1 only; Cap2 and Cap3 are ignored,
                    ' and a zero Cap1 gives 0.
                    If .Item("45").Capturado Then
                        If .Item("45").Cap1 <> 0 Then
                            Dias_Mes = .Item("45").Cap1
                        Else
                            Dias_Mes = 0
                        End If
                    Else
                        ' A hire or rehire ("A" or "R") dated inside the period replaces days
                        ' worked with the days from that date to period end, both included. For
                        ' example, a movement on the 20th with the period ending on the 31st gives
                        ' 31 - 20 + 1 = 12.
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                            dias_laborados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                        End If


                        ' Types "SA" and "SB" use the ValesDespensaSc amount and every other type
                        ' uses ValesDespensaCc. Either amount is prorated over the calendar days
                        ' of the period's starting month and capped at the full amount. For
                        ' example, 1,000 over a 30-day month for 12 days gives 400; 35 days would
                        ' be capped at 1,000.
                        If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then

                            Dim Monto_VD As Double
                            Monto_VD = gPARAMS02.ValesDespensaSc
                            Dim Dias_Mens As Double
                            Dias_Mens = Date.DaysInMonth(Year(mPERIODO.FechaInicial()), Month(mPERIODO.FechaInicial()))
                            Dias_Mes = (Monto_VD / Dias_Mens) * dias_laborados
                            If Dias_Mes > Monto_VD Then Dias_Mes = Monto_VD

                        Else


                            Dim Monto_VD As Double
                            Monto_VD = gPARAMS02.ValesDespensaCc
                            Dim Dias_Mens As Double
                            Dias_Mens = Date.DaysInMonth(Year(mPERIODO.FechaInicial()), Month(mPERIODO.FechaInicial()))
                            Dias_Mes = (Monto_VD / Dias_Mens) * dias_laborados
                            If Dias_Mes > Monto_VD Then Dias_Mes = Monto_VD


                        End If


                    End If

                    ' Rounds to a whole amount, but only a fraction strictly above one half rounds
                    ' up. For example, 400.6 becomes 401 and 400.5 becomes 400. Dias_Mes goes
                    ' through Decimal for the truncation.
                    If (Dias_Mes - Convert.ToDouble(Decimal.Truncate(Dias_Mes))) > 0.5 Then
                        Dias_Mes = Decimal.Truncate(Dias_Mes) + 1
                    Else
                        Dias_Mes = Decimal.Truncate(Dias_Mes)
                    End If
                    .Item("45").Total = Dias_Mes


                    ' The exempt limit is the daily cap times days worked. This uses the
                    ' hire-adjusted days when that branch ran.
                    ValesDespensaExentosMensual = ValesDespensaExentosDiarios * dias_laborados
                    Dim EXE As Double
                    ' Exempt is the smaller of the voucher and the limit. For example, a limit of
                    ' 100 a day for 30 days is 3,000: a voucher of 401 is fully exempt, and a
                    ' voucher of 3,500 splits into 3,000 exempt and 500 taxable.
                    EXE = IIf(.Item("45").Total <= ValesDespensaExentosMensual, .Item("45").Total, ValesDespensaExentosMensual)

                    ' The exempt and taxable split of the vouchers is kept on concept 45; EX49
                    ' holds the exempt amount.
                    .Item("EX49").Total = EXE
                    .Item("45").Exento = EXE

                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                Else
                    .Item("45").Total = 0
                End If

            End With

        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function



    ''' <summary>
    ''' PERCEPCIONES    SUBSIDIO por incapacidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Runs only when the Subsidio_Incap parameter is nonzero. Cap1 counts days at 40% of the
        ' daily wage, Cap2 counts days at the full daily wage, and Cap3 is a direct amount. For
        ' example, a daily wage of 500 with Cap1 = 3 gives 500 * 0.4 * 3 = 600. If none of the
        ' three is nonzero, Total keeps its previous value.
        Try

            With mCONCEPTOS

                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' A parameter value of 1 makes the whole amount taxable. Any other nonzero
                    ' value makes it all exempt.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' PERCEPCIONES    AJUSTE A SUELDOS NETOS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total takes the first nonzero capture; if there is none, the previous Total stays.
        Try
            Dim uma_ As Double, mTOTAL_PGR1 As Double
            Dim mDIAS_MES As Integer
            With mCONCEPTOS

                'PUSE CAP1 5/11/2013
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' The adjustment is added to the taxable base PGR1, so this must run before the
                ' ISPT methods read PGR1. Running it twice in one calculation would add the amount
                ' twice.
                .Item("PGR1").Total += .Item("50").Total



                ' The adjustment is never exempt, so Gravado equals Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DEDUCCIONES   ISPT  REGLAMENTO 86 PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Monthly wage is the daily wage times the days in the month the period starts in. isp
        ' holds the tax on that wage alone, which is the baseline for every concept below.
        Try

            Dim sd As Double, dm As Integer, wp86 As Double
            With mCONCEPTOS
                dm = Date.DaysInMonth(Year(mPERIODO.FechaInicial()), Month(mPERIODO.FechaInicial()))
                sd = mTRABAJADOR.SueldoDiario * dm
                Dim isp As New CLS_IMPUESTOS
                Dim isP86 As New CLS_IMPUESTOS
                Dim anual86 As New CLS_IMPUESTOS


                'REGLAMENTO86 --------------------------------------------------------------------------------------------------------------------------------
                isp.CalculoReglamento113_(sd)
                ' Each concept below whose Reglamento is 86 gets its own proportional tax. Its
                ' amount is turned into a monthly slice (amount / 365 * 30.4), the slice is added
                ' to the monthly wage, and the extra tax the slice causes, divided by the slice,
                ' gives a rate. That rate is then applied to the whole amount.
                Dim tot31 As Double, tot31C As Double, tot04A As Double, tot28 As Double

                tot31 = 0 : tot31C = 0 : tot04A = 0

                ' For example, a taxable 3,650 gives a slice of 304. If the tax on wage plus 304
                ' exceeds the baseline tax by 30.4, the rate is 0.1 and the tax for the concept is
                ' 365.
                If .Item("31").Reglamento = 86 Then
                    wp86 = .Item("31").Total - .Item("EX31").Total
                    ' Only concept 31 uses the amount net of its exempt part (EX31), and a zero
                    ' net skips the calculation, leaving tot31 at 0 from the reset above.
                    If wp86 <> 0 Then 'Si tiene ptu
                        Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                        Dim tot86 As Double


                        ispGtot = wp86 / 365 * 30.4
                        ptot = sd + ispGtot
                        ' anual86 is reused for each concept, and its ISPT is read straight after
                        ' each CalculoReglamento113_ call.
                        anual86.CalculoReglamento113_(ptot)
                        tot86 = (anual86.ISPT - isp.ISPT)
                        If ispGtot <> 0 Then
                            p86d = tot86 / ispGtot
                            tot31 = wp86 * p86d
                        Else
                            tot31 = 0
                        End If

                    End If

                Else
                    tot31 = 0
                End If

                ' 31C, 04A and 28 use their full Total. A zero Total gives a zero slice and
                ' therefore a tax of 0.
                If .Item("31C").Reglamento = 86 Then
                    wp86 = .Item("31C").Total

                    Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                    Dim tot86 As Double

                    ispGtot = wp86 / 365 * 30.4
                    ptot = sd + ispGtot
                    anual86.CalculoReglamento113_(ptot)
                    tot86 = (anual86.ISPT - isp.ISPT)
                    If ispGtot <> 0 Then
                        p86d = tot86 / ispGtot
                        tot31C = wp86 * p86d
                    Else
                        tot31C = 0
                    End If


                Else
                    tot31C = 0
                End If

                If .Item("04A").Reglamento = 86 Then
                    wp86 = .Item("04A").Total

                    Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                    Dim tot86 As Double

                    ispGtot = wp86 / 365 * 30.4
                    ptot = sd + ispGtot
                    anual86.CalculoReglamento113_(ptot)
                    tot86 = (anual86.ISPT - isp.ISPT)
                    If ispGtot <> 0 Then
                        p86d = tot86 / ispGtot
                        tot04A = wp86 * p86d
                    Else
                        tot04A = 0
                    End If

                Else
                    tot04A = 0

                End If

                If .Item("28").Reglamento = 86 Then
                    wp86 = .Item("28").Total
                    Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                    Dim tot86 As Double

                    ispGtot = wp86 / 365 * 30.4
                    ptot = sd + ispGtot
                    anual86.CalculoReglamento113_(ptot)
                    tot86 = (anual86.ISPT - isp.ISPT)

                    If ispGtot <> 0 Then
                        p86d = tot86 / ispGtot
                        tot28 = wp86 * p86d
                    Else
                        tot28 = 0
                    End If


                Else
                    tot28 = 0
                End If

                ' 51B is assigned, not added to. d_51x_REGLAMENTO_86_ also assigns 51B, so
                ' whichever of the two runs later sets the value.
                .Item("51B").Total = tot31 + tot04A + tot31C + tot28
            End With


        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DEDUCCIONES   ISPT  CALCULADO SEGUN LA TABLA DEL IMPUESTO SOBRE LA RENTA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The base is PGR1 as it stands when this runs. A base of zero or less gives both tax and
        ' subsidy 0. Tax and subsidy come from the table named by the period's Tabla_Ispt.
        Try

            Dim BaseGravada As Double
            With mCONCEPTOS
                BaseGravada = .Item("PGR1").Total
                Dim TOTAL_ISPT As Double = 0
                Dim TOTAL_SUBSIDIO As Double = 0
                If BaseGravada > 0 Then
                    TOTAL_ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), BaseGravada)
                    TOTAL_SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), BaseGravada)

                End If
                .Item("IMP1").Total = TOTAL_ISPT
                .Item("CRED").Total = TOTAL_SUBSIDIO
                Dim ISPTdiff As Double
                ' A positive net goes to 51 as tax withheld; a negative net goes to 51A as a
                ' negative amount. For example, tax 500 with subsidy 200 gives 51 = 300, while tax
                ' 100 with subsidy 250 gives 51A = -150. A net of exactly 0 changes neither entry.
                ISPTdiff = .Item("IMP1").Total - .Item("CRED").Total
                If ISPTdiff > 0 Then
                    .Item("51").Total = ISPTdiff
                    .Item("51A").Total = 0
                ElseIf ISPTdiff < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISPTdiff
                End If

                ' A captured 51 clears 51A and takes its first nonzero capture. If all three
                ' captures are zero, the computed tax stays.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0

                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If

                End If

                ' This is checked after 51, so when both are captured, 51 ends at 0 and 51A takes
                ' its own capture.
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


            End With
        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' DEDUCCIONES   ISPT  CALCULADO SEGUN LA TABLA DEL IMPUESTO SOBRE LA RENTA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Taxes a monthly-equivalent base, then scales the monthly tax back to the days paid. In
        ' later periods of the same month, it subtracts what the month's earlier periods already
        ' accumulated in mANUALES.
        Try

            Dim BaseGravadaPrm As Double, BaseGravadaSnd As Double
            With mCONCEPTOS
                Dim Suma_Dias_Prima As Double
                Dim Suma_Dias_AcumuladoMensual As Double

                Suma_Dias_Prima = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                Suma_Dias_AcumuladoMensual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPXP").AcumuladoMensual

                ' In the month's first period the base is PGR1 per day times 30.4166. For example,
                ' 5,000 for 15 days gives about 10,138.87.
                If mPERIODO.IsMesInicio Then
                    If Suma_Dias_Prima > 0 Then
                        BaseGravadaPrm = .Item("PGR1").Total / Suma_Dias_Prima * 30.4166
                    Else
                        BaseGravadaPrm = 0
                    End If
                Else
                    ' In later periods both the pay and the days include the month's accumulated
                    ' values. With no days at all, the base is 0.
                    BaseGravadaPrm = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    If Suma_Dias_Prima + Suma_Dias_AcumuladoMensual <> 0 Then
                        BaseGravadaPrm /= Suma_Dias_Prima + Suma_Dias_AcumuladoMensual
                        BaseGravadaPrm *= 30.4166
                    Else
                        BaseGravadaPrm = 0
                    End If

                End If


                ' A nonzero PGR1 capture replaces PGR1 and recomputes the base from this period's
                ' days alone, even in a later period of the month.
                If .Item("PGR1").Cap1 <> 0 Then
                    'Ene-2014

                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    If Suma_Dias_Prima > 0 Then BaseGravadaPrm = .Item("PGR1").Total / Suma_Dias_Prima * 30.4166 Else BaseGravadaPrm = 0

                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    'Ene-2014
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    If Suma_Dias_Prima > 0 Then BaseGravadaPrm = .Item("PGR1").Total / Suma_Dias_Prima * 30.4166 Else BaseGravadaPrm = 0

                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    'Ene-2014
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    If Suma_Dias_Prima > 0 Then BaseGravadaPrm = .Item("PGR1").Total / Suma_Dias_Prima * 30.4166 Else BaseGravadaPrm = 0

                End If




                Dim milimiteInferior As Double
                Dim mcuotaFija As Double
                Dim mexcedente As Double, mporcentaje As Double
                Dim mimporte As Double

                'TABLAS DEL NUEVO I.S.R. A PARTIR DE 2008
                Dim tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravadaPrm)
                Dim tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravadaPrm)
                Dim tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravadaPrm)

                'Tabla normal
                milimiteInferior = tabla113.LimiteInferior
                mcuotaFija = tabla113.CuotaFija
                mexcedente = tabla113.Excedente
                mporcentaje = mexcedente / 100


                ' Monthly tax is (base minus lower limit) times the rate plus the fixed fee. For
                ' example, base 10,000, limit 8,000, 20% and fee 700 give 400 + 700 = 1,100.
                mimporte = (BaseGravadaPrm - milimiteInferior) * mporcentaje + mcuotaFija

                ' The first period gets the monthly tax per day times its days; for example, 1,100
                ' / 30.4166 * 15 is about 542.47. Later periods get the tax for all the month's
                ' days minus the IMP1 already accumulated in the month.
                If mPERIODO.IsMesInicio Then
                    .Item("IMP1").Total = mimporte / 30.4166 * Suma_Dias_Prima
                Else
                    .Item("IMP1").Total = mimporte / 30.4166 * (Suma_Dias_Prima + Suma_Dias_AcumuladoMensual) - mANUALES.Item("IMP1").AcumuladoMensual
                End If


                .Item("SUBS").Total = 0

                'Tabla Subsidio 2014
                Dim mcuota115 As Double = tabla115.CuotaFija
                Dim TOTAL_SUBSIDIO_PGR1_POR_DIAS_115 As Double

                '-------------ISPSW
                If mPERIODO.IsMesInicio Then
                    TOTAL_SUBSIDIO_PGR1_POR_DIAS_115 = mcuota115 / 30.4166 * Suma_Dias_Prima
                    .Item("CRED").Total = TOTAL_SUBSIDIO_PGR1_POR_DIAS_115
                Else
                    .Item("CRED").Total = mcuota115 / 30.4166 * (Suma_Dias_Prima + Suma_Dias_AcumuladoMensual) - mTRABAJADOR.CRED_anterior

                    .Item("CRED").Total = mcuota115 / 30.4166 * (Suma_Dias_Prima + Suma_Dias_AcumuladoMensual) - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' A nonzero CRED capture overrides the computed credit even if CRED is not marked
                ' captured.
                If .Item("CRED").Cap1 <> 0 Then
                    'Ene-2014

                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    'Ene-2014
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    'Ene-2014
                    .Item("CRED").Total = .Item("CRED").Cap3

                End If

                Dim ISPTdiff As Double
                ISPTdiff = .Item("IMP1").Total - .Item("CRED").Total
                ' Unlike d_51_ISPT_SegunTabla, a net of exactly 0 falls to the Else branch and
                ' sets both 51 and 51A to 0.
                If ISPTdiff > 0 Then
                    .Item("51").Total = ISPTdiff
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ISPTdiff
                End If

                ' A captured 51 whose three captures are all zero reaches the final branch, so its
                ' Total is forced to 0 rather than keeping the computed tax. 51A below follows the
                ' same rule.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    ElseIf .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If

                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    ElseIf .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                End If

                '288
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDUCCIONES   ISPT  REGLAMENTO 86 PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Overridable Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses a fixed 30-day month for both the wage and the slice (amount / 365 * 30). For
        ' example, 3,650 gives a slice of 300.
        Try
            Dim sd As Double, DM As Integer, wp86 As Double
            With mCONCEPTOS
                DM = 30
                sd = mTRABAJADOR.SueldoDiario * DM
                Dim isp As New CLS_IMPUESTOS
                Dim isP86 As New CLS_IMPUESTOS
                Dim anual86 As New CLS_IMPUESTOS


                'REGLAMENTO86 --------------------------------------------------------------------------------------------------------------------------------
                isp.CalculoReglamento113_(sd)
                Dim tot30 As Double, tot21 As Double

                ' For concept 30, a captured 51B takes priority through its Cap1. Otherwise a
                ' captured 51D is used through its Cap1, with negatives turned into 0. Only when
                ' neither is captured is the proportional tax computed on 30 net of EX30.
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        tot30 = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        If .Item("51D").Cap1 < 0 Then
                            tot30 = 0
                        Else
                            tot30 = .Item("51D").Cap1
                        End If

                    Else
                        wp86 = .Item("30").Total - .Item("EX30").Total
                        Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                        Dim tot86 As Double
                        ispGtot = wp86 / 365 * DM
                        ptot = sd + ispGtot
                        ' Concept 30 uses isP86 and concept 21 uses anual86. Both are compared
                        ' against the same baseline isp.
                        isP86.CalculoReglamento113_(ptot)
                        tot86 = (isP86.ISPT - isp.ISPT)
                        If ispGtot <> 0 Then
                            p86d = tot86 / ispGtot
                            tot30 = wp86 * p86d
                        Else
                            tot30 = 0
                        End If

                    End If
                Else
                    tot30 = 0
                End If

                ' Concept 21 is taxed on its amount net of EX21, by the same proportional method.
                If .Item("21").Reglamento = 86 Then

                    wp86 = .Item("21").Total - .Item("EX21").Total

                    Dim ispGtot As Double, p86 As Double, p86d As Double, ptot As Double
                    Dim tot86 As Double

                    ispGtot = wp86 / 365 * DM
                    ptot = sd + ispGtot
                    anual86.CalculoReglamento113_(ptot)
                    tot86 = (anual86.ISPT - isp.ISPT)
                    If ispGtot <> 0 Then
                        p86d = tot86 / ispGtot
                        tot21 = wp86 * p86d
                    Else
                        tot21 = 0
                    End If

                Else
                    tot21 = 0
                End If

                ' Assigns 51B and replaces any value set by d_51x_REGLAMENTO_86_PTU_. A later
                ' d_51B_AJUSTE_ISPT_ can still override it.
                .Item("51B").Total = tot30 + tot21

                ' In a special period that is not IsEspecial2, the regular tax entries are cleared
                ' so only 51B is withheld. This must run after the ISPT methods, or they would
                ' fill those entries again.
                If mPERIODO.IsEspecial And Not (mPERIODO.IsEspecial2) Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the worker's effective monthly tax rate to PGR3. That rate is the tax on daily wage
    ''' times days in the month, divided by that wage. For example, tax 1,500 on 15,000 is a rate of
    ''' 0.1, so a PGR3 of 2,000 puts 200 in 51C. This method takes CLS_TRABAJADOR rather than
    ''' CLS_TRABAJADORc.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim sd As Double, dm As Integer, WP79 As Double, ibitot As Double = 0, P79 As Double, Isptot As Double
            With mCONCEPTOS
                dm = Date.DaysInMonth(Year(mPERIODO.FechaInicial()), Month(mPERIODO.FechaInicial()))
                sd = mTRABAJADOR.SueldoDiario * dm
                Dim isp As New CLS_IMPUESTOS

                'REGLAMENTO79 --------------------------------------------------------------------------------------------------------------------------------
                isp.CalculoReglamento113_(sd)
                ibitot = isp.ISPT / sd

                WP79 = .Item("PGR3").Total
                Isptot = WP79 * ibitot
                .Item("51C").Total = Isptot

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERCEPCIONES    Ajuste ISPT ANUAL
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Acts only when 51D is captured. With Cap3 at zero, Total is Cap1 with negatives turned
        ' into 0. With any nonzero Cap3, Total becomes 0.01 whatever Cap1 holds. When 51D is not
        ' captured, Total is left untouched.
        Try

            With mCONCEPTOS

                With .Item("51D")
                    If .Capturado Then
                        If .Cap3 = 0 Then
                            If .Cap1 < 0 Then
                                .Total = 0
                            Else
                                .Total = .Cap1
                            End If
                        Else
                            .Total = 0.01
                        End If
                    End If
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' PERCEPCIONES    AJUSTE ISPT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture overrides 51B without checking Capturado. If all captures are
        ' zero, the value from the reglamento 86 methods stays, so this must run after them for an
        ' override to take effect.
        Try

            With mCONCEPTOS
                'PUSE CAP1 5/11/2013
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

End Class
