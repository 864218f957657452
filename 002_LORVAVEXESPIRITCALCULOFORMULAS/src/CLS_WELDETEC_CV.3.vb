' Computes individual payroll concepts for one worker and one period: savings fund and its
' interest and refunds, grocery vouchers, incapacity subsidy, travel expenses, net-pay
' adjustments, manual adjustments, and two ways of computing income tax. The functions share no
' fields. They talk to each other only through the concept collection passed in, reading and
' writing entries keyed by code strings such as "42", "EX42", "PSGR" and "PGR1". Captured values
' (Capturado, Cap1 to Cap3) override computed ones. Order matters: p_42, p_45 and p_50 add to PSGR
' or PGR1, which d_51_ISPT_ reads as its taxable base, so they must run before it. Every function
' catches its own exception and shows it in a message box, so a failure can leave concepts partly
' written.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the savings fund (concept 42) and its exempt part. Two caps are used. LimiteExento
    ''' caps the fund amount. LimiteExento_2 is what is still exempt this month after the exempt
    ''' amount already accumulated in EX42.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO, TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim DiasPeriodo As Integer, Porcentaje_FondoAhorro As Double
            Dim FondoAhorro As Double, Total_Aportacion As Double, LimiteExento As Double, LimiteExento_2 As Double, FondoAhorroFinAnio As Double
            Dim IMSS_PAGO As Double

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            '---------------------------------------------------
            'se requiere aplica Uma para obtener el Exento
            '---------------------------------------------------

            Dim UMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' UMA_C drives the exempt cap and UMA drives the amount cap, so the two caps can use
            ' different daily bases: UMA_C is chosen by Exento_UMA, UMA by AplicaUma = "SI".
            Dim UMA_C As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '---------------------------------------------------
            'LIMITE DE EXENCION
            '---------------------------------------------------
            LimiteExento = UMA * 30 * 10 * 0.13
            ' Example: a daily base of 100 gives 100 * 30 * 10 * 0.13 = 3900, halved to 1950 for
            ' the amount cap.
            LimiteExento = LimiteExento / 2

            LimiteExento_2 = UMA_C * 30 * 10 * 0.13

            ' Same 3900 monthly exempt cap, less the exempt amount already accumulated this month;
            ' with 1000 accumulated it leaves 2900. If the accumulation exceeds the cap, the next
            ' line floors the result at 0.
            LimiteExento_2 = LimiteExento_2 - ANUALES("EX42").AcumuladoMensual
            LimiteExento_2 = IIf(LimiteExento_2 <= 0, 0, LimiteExento_2)
            'Se requiere por Consultore el limite de exento de Fondo Ahorro - 05/09/2020


            DiasPeriodo = PERIODO.Dias
            ' Despite its name, this is a day count: the days of DVIG, DVAC and DPXP for the
            ' period. It multiplies the daily salary below.
            Total_Aportacion = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total

            '----------------------------------
            'FONDO AHORRO
            '----------------------------------

            If CONCEPTOS("42").Capturado = True Then
                ' A captured amount is taken as is and is not limited by LimiteExento; only its
                ' exempt part is capped by LimiteExento_2.
                CONCEPTOS("42").Total = CONCEPTOS("42").Cap1
                FondoAhorro = CONCEPTOS("42").Total
                If FondoAhorro > LimiteExento_2 Then
                    CONCEPTOS("42").Exento = LimiteExento_2 'Se requiere por Consultore el limite de exento de Fondo Ahorro - 05/09/2020
                Else
                    CONCEPTOS("42").Exento = FondoAhorro
                End If
            Else
                ' Workers of type "SA" or "SB" use the FondoAhorroSp percentage; every other type
                ' uses FondoAhorroCp.
                If TRABAJADOR.TipoTrabajador.Trim = "SA" Or TRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    Porcentaje_FondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    Porcentaje_FondoAhorro = gPARAMS02.FondoAhorroCp
                End If

                ' Example: a daily salary of 500, 15 days and a percentage of 0.13 give 500 * 15 *
                ' 0.13 = 975.
                FondoAhorro = TRABAJADOR.SueldoDiario * Total_Aportacion * Porcentaje_FondoAhorro

                'Fondo ahorro sobre aguinaldo
                If CONCEPTOS("05").Total >= 0 Then
                    ' The year-end bonus (concept 05) also earns the fund percentage, capped at
                    ' LimiteExento. The condition holds for a zero total too, which simply yields
                    ' 0.
                    FondoAhorroFinAnio = ((CONCEPTOS("05").Total * Porcentaje_FondoAhorro))

                    If FondoAhorroFinAnio > LimiteExento Then
                        FondoAhorroFinAnio = LimiteExento
                    End If


                    If FondoAhorroFinAnio > LimiteExento_2 Then
                        CONCEPTOS("42").Exento += LimiteExento_2 'Se requiere por Consultore el limite de exento de Fondo Ahorro - 05/09/2020
                    Else
                        CONCEPTOS("42").Exento += FondoAhorroFinAnio
                    End If
                End If

                'Fondo ahorro sobre prima vacacional

                If Not CONCEPTOS("14").Total = 0 Then
                    ' The vacation premium (concept 14) earns the same percentage. If it is zero,
                    ' IMSS_PAGO keeps its initial 0.
                    IMSS_PAGO = CONCEPTOS("14").Total * Porcentaje_FondoAhorro
                End If

                ' Salary, bonus and premium contributions are summed and then capped at
                ' LimiteExento. Example: 975 + 300 + 50 = 1325, which stays under a cap of 1950.
                FondoAhorro = FondoAhorro + FondoAhorroFinAnio
                FondoAhorro = FondoAhorro + IMSS_PAGO

                If FondoAhorro > LimiteExento Then
                    FondoAhorro = LimiteExento
                End If

                ' The exempt part is the smaller of the fund and the remaining monthly exemption.
                ' With 1325 and 2900 remaining it is 1325; with only 1000 remaining it is 1000.
                If FondoAhorro > LimiteExento_2 Then
                    CONCEPTOS("42").Exento = LimiteExento_2 'Se requiere por Consultore el limite de exento de Fondo Ahorro - 05/09/2020
                Else
                    CONCEPTOS("42").Exento = FondoAhorro
                End If
            End If

            ' The same amount goes to 42, 54A and 54. These are the codes p_44 and p_44A look up
            ' in the balance collection.
            CONCEPTOS("42").Total = FondoAhorro
            CONCEPTOS("54A").Total = FondoAhorro
            CONCEPTOS("54").Total = FondoAhorro
            CONCEPTOS("EX42").Total = CONCEPTOS("42").Exento

            ' Only the taxable surplus (total minus exempt) is added to PSGR. d_51_ISPT_ includes
            ' PSGR in its taxable base.
            CONCEPTOS("PSGR").Total += (CONCEPTOS("42").Total - CONCEPTOS("EX42").Total)


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest on the savings fund (42A) is treated as fully exempt. If the concept is not
    ''' captured, it keeps whatever Total it already had.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado = True Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                ' EX42A mirrors the exempt amount so later steps can accumulate it.
                mCONCEPTOS("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 42B the first nonzero capture of Cap1, Cap2, Cap3 wins, and all zero sets the total to
    ''' 0. Exempt and taxable are cleared whether or not it was captured.
    ''' </summary>
    Public Function p_42B_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42B")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The worker's fund refund (44) comes from a capture or from the "54" balance that p_42 feeds.
    ''' If neither exists, the previous Total is kept.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado = True Then
                    .Total = .Cap1
                Else 'se saca el saldo
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                ' The refund is fully exempt, so Gravado always ends at 0.
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is assigned here, while p_44A adds to it. p_44 must therefore run first, or
                ' it would wipe out the company refund's exempt part.
                mCONCEPTOS("EX44").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado = True Then
                    .Total = .Cap1
                Else 'se saca el saldo
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' Accumulates onto the EX44 already set by p_44 for the worker's share.
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) and their exempt part (49/EX49). Uncaptured vouchers are only
    ''' computed in the month-end period; otherwise Valesdespensa stays 0 and nothing is written.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Dim HastaTope As Double, DiasAplicados As Double, LimiteExento As Double, LimiteExentMensual As Double, Valesdespensa As Double
        Dim PERIODO As CLS_PERIODO, TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim Faltas_a_Vales As Double
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mAnuales

            '---------------------------------------------------
            'se requiere aplica Uma para obtener el Exento
            '---------------------------------------------------

            Dim UMA As Double = IIf(CONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim UMA_C As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '---------------------------------------------------
            'LIMITE DE EXENCION
            '---------------------------------------------------
            LimiteExento = UMA * 30

            ' Amount cap: 30 days of the daily base chosen by AplicaUma, e.g. 100 * 30 = 3000,
            ' rounded.
            LimiteExento = MOD_FUNCIONES.Redondea(LimiteExento)

            LimiteExentMensual = UMA_C * 30

            ' Exempt cap: 30 days of the base chosen by Exento_UMA, less this month's accumulated
            ' EX49, floored at 0. With 3000 and 1200 accumulated, 1800 remains.
            LimiteExentMensual = LimiteExentMensual - ANUALES("EX49").AcumuladoMensual
            LimiteExentMensual = IIf(LimiteExentMensual <= 0, 0, LimiteExentMensual)

            LimiteExentMensual = MOD_FUNCIONES.Redondea(LimiteExentMensual)

            '----------------------------------
            'valesdespensa
            '----------------------------------
            If CONCEPTOS("45").Capturado = True Then
                Valesdespensa = CONCEPTOS("45").Cap1
                Faltas_a_Vales = Valesdespensa
            Else
                If mPERIODO.IsMesFin = True Then
                    ' A hire or rehire ("A" or "R") dated inside the period counts days from that
                    ' date to the period end, inclusive. A movement on the 10th with a period
                    ' ending on the 31st gives 21 + 1 = 22 days.
                    If (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And (TRABAJADOR.FechaUltimoMov >= PERIODO.FechaInicial And TRABAJADOR.FechaUltimoMov <= PERIODO.FechaFinal) Then
                        DiasAplicados = DateDiff(DateInterval.DayOfYear, TRABAJADOR.FechaUltimoMov, PERIODO.FechaFinal) + 1
                    Else
                        ' Otherwise the days are this period's plus this month's accumulated DVIG
                        ' and DVAC, plus pending (DPEND) and DPXP days.
                        DiasAplicados = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + mAnuales("DVIG").AcumuladoMensual + mAnuales("DVAC").AcumuladoMensual + CONCEPTOS("DPEND").Total + CONCEPTOS("DPXP").Total
                    End If
                    ' Incapacity days for the period and the month are subtracted only when days
                    ' are positive, and the result is floored at 0.
                    DiasAplicados = DiasAplicados - IIf(DiasAplicados > 0, CONCEPTOS("DINCAP").Total + mAnuales("DINCAP").AcumuladoMensual, 0)
                    DiasAplicados = IIf(DiasAplicados < 0, 0, DiasAplicados)

                    ' Worker types starting with "S" get the fixed ValesDespensaSc amount prorated
                    ' over the calendar days of the start month, plus 1. Example: 1000 / 30 * 15 +
                    ' 1 = 501. The cap in this branch is 501 rather than the UMA limit.
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        LimiteExento = 501 'NO REQUIEREN EXCENTO DE LOS VALES DESPENSA YA QUE SE PAGA UN SUELDO DIAN?RIO RERERENTE AL BONO
                        Valesdespensa = gPARAMS02.ValesDespensaSc
                        HastaTope = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Valesdespensa = Valesdespensa / HastaTope * DiasAplicados + 1
                    ElseIf Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        LimiteExento = 701 'NO REQUIEREN EXCENTO DE LOS VALES DESPENSA YA QUE SE PAGA CON EL SMG 
                        HastaTope = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        If TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R" Then
                            Valesdespensa = TRABAJADOR.SueldoDiario * DiasAplicados * gPARAMS02.ValesDespensaCp + 1
                        Else
                            Valesdespensa = TRABAJADOR.SueldoDiario * DiasAplicados * gPARAMS02.ValesDespensaCp + 1
                        End If
                    End If

                    Valesdespensa = MOD_FUNCIONES.Redondea(Valesdespensa)

                    If Valesdespensa > LimiteExento Then
                        Valesdespensa = LimiteExento
                    End If



                    ' The exempt amount is the smaller of the vouchers and the remaining monthly
                    ' exemption: 451 against 1800 remaining stays 451.
                    If Valesdespensa > LimiteExentMensual Then
                        Faltas_a_Vales = LimiteExentMensual
                    Else
                        Faltas_a_Vales = Valesdespensa
                    End If


                End If
            End If

            ' Only a positive voucher amount writes the concepts. The exempt amount goes to 45, 49
            ' and EX49, and the surplus over it is added to PSGR for d_51_ISPT_.
            If Valesdespensa > 0 Then
                CONCEPTOS("45").Total = Valesdespensa
                CONCEPTOS("45").Exento = Faltas_a_Vales
                CONCEPTOS("49").Total = Faltas_a_Vales
                CONCEPTOS("49").Exento = Faltas_a_Vales
                CONCEPTOS("EX49").Total = Faltas_a_Vales
                CONCEPTOS("PSGR").Total += (CONCEPTOS("45").Total - CONCEPTOS("45").Exento)
            End If
        Catch ed As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ed.Message)
        End Try
    End Function


    ''' <summary>
    ''' The incapacity subsidy (46) is computed only when the Subsidio_Incap parameter is nonzero.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------20 de Diciembre de 2011--------------------
        'Si la porcion 1 es mayor a 0 se paga un porcentaje dado sobre el SD
        'de lo contrario, si la porcion 2 es mayor a 0 se paga un porcentaje dado sobre el SD
        'IMPORTANTE: La Porcion3 se calcula de forma manual y actualmente esta calculada como si fuera calculada por el SD
        'si el calculo nosale manual, se hace el cambio en esta rutina.
        '-----------------20 de Diciembre de 2011--------------------
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                ' Cap1 is taken as days paid at 40% of the daily salary, e.g. 400 * 0.4 * 3 = 480.
                ' Cap2 is days at the full daily salary, and Cap3 is a direct amount. If all three
                ' are zero, Total is left unchanged.
                If Not CONCEPTOS("46").Cap1 = 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
                ElseIf Not CONCEPTOS("46").Cap2 = 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("46").Cap2
                ElseIf Not CONCEPTOS("46").Cap3 = 0 Then
                    CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                End If

                ' Parameter value 1 makes the subsidy fully taxable and 2 fully exempt. Any other
                ' nonzero value leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    CONCEPTOS("46").Exento = 0#
                    CONCEPTOS("46").Gravado = CONCEPTOS("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    CONCEPTOS("46").Exento = CONCEPTOS("46").Total
                    CONCEPTOS("46").Gravado = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    '----------------------------------------------------------
    Public Function p_48_VIATICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Travel expenses (48) take Cap1 only when captured; otherwise the prior Total
                ' stands.
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_48_VIATICOS_ : " & ex.Message)
        End Try
    End Function


    '----------------------------------------------------------------------
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim NetoTotal As Double, NetoMensual As Double, DiasMes As Integer
        Dim NetoPeriodo As Double, PorcGravado As Double

        Try
            CONCEPTOS = mCONCEPTOS
            ' The net-pay adjustment (50) takes the first nonzero capture. With no capture its
            ' existing Total is kept and still added to PGR1 below.
            If Not CONCEPTOS("50").Cap1 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf Not CONCEPTOS("50").Cap2 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf Not CONCEPTOS("50").Cap3 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If
            ' Added into PGR1, the taxable base that d_51_ISPT_ reads, so this must run before it.
            ' Running it twice would add the amount twice.
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total
            CONCEPTOS("50").Exento = 0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    '----------------------------------------------------------
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' A captured 890Z replaces the total. d_51_ISPT_ can also write 890Z at month end, so
            ' whichever runs last determines the value.
            If CONCEPTOS("890Z").Capturado = True Then
                CONCEPTOS("890Z").Total = CONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' A captured 590Z simply replaces the total; nothing else derives from it here.
            If CONCEPTOS("590Z").Capturado = True Then
                CONCEPTOS("590Z").Total = CONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the extra tax (51B) on PTU, year-end and other lump sums with a proportional
        ' rate. A month of salary (daily * calendar days of the start month) is taxed with and
        ' without one month's share of each lump sum. The tax difference over that share gives a
        ' rate, which is applied to the whole lump sum.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim GravadoA As Double, GravadoPTUGer As Double, GravadoPTU As Double, GravadoAguil As Double
        Dim PTU_Diario_GRAV As Double, AGUIL_Diario_GRAV As Double, VTOTAL As Double, Xcompara As Double, FactorISR As Double
        Dim DiasMes As Integer
        Dim PTU_ISR As Double, PTUGER_ISR As Double, AGUIL_ISR As Double, PPD_ISR As Double
        Dim IMPUESTOS_SIN As New CLS_IMPUESTOS
        Dim IMPUESTOS_CON As New CLS_IMPUESTOS
        Dim IMPUESTOS_PER As New CLS_IMPUESTOS

        '------------------20 de Diciembre de 2011---------------------------------------------------
        'El reglamento 86
        'Si hay pendiente las Proporcionales y las aguinaldos se calcula
        'ISPT nada mas como si se le dieran los aguinaldos y proporcionales
        '======================================================================
        Try
            CONCEPTOS = mCONCEPTOS
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Base month: a daily salary of 300 in a 31-day month gives 9300, taxed once as the
            ' reference in IMPUESTOS_SIN.
            GravadoA = mTRABAJADOR.SueldoDiario * DiasMes
            IMPUESTOS_SIN.CalculoReglamento113SinSubsEmp_(GravadoA)
            PTU_ISR = 0
            PTUGER_ISR = 0
            AGUIL_ISR = 0

            If CONCEPTOS("31").Reglamento = 86 Then
                ' For concept 31 only the taxable part (total minus EX31) is used; 31C, 04A and 28
                ' use their full totals.
                GravadoPTU = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                If Not GravadoPTU = 0 Then
                    ' Monthly share: 3650 / 365 * 30.4 = 304. If the tax on 9300 + 304 is 30.4
                    ' higher than on 9300, the rate is 0.1 and the tax on the PTU is 3650 * 0.1 =
                    ' 365.
                    PTU_Diario_GRAV = GravadoPTU / 365 * 30.4
                    VTOTAL = GravadoA + PTU_Diario_GRAV
                    IMPUESTOS_CON.CalculoReglamento113SinSubsEmp_(VTOTAL)
                    Xcompara = IMPUESTOS_CON.ISPT - IMPUESTOS_SIN.ISPT
                    If Not PTU_Diario_GRAV = 0 Then
                        FactorISR = Xcompara / PTU_Diario_GRAV
                        PTU_ISR = GravadoPTU * FactorISR
                    Else
                        PTU_ISR = 0
                    End If
                End If
            Else
                PTU_ISR = 0
            End If

            If CONCEPTOS("31C").Reglamento = 86 Then
                GravadoPTU = CONCEPTOS("31C").Total
                PTU_Diario_GRAV = GravadoPTU / 365 * 30.4
                VTOTAL = GravadoA + PTU_Diario_GRAV
                ' IMPUESTOS_CON is reused for every concept, so each block recalculates it before
                ' reading ISPT.
                IMPUESTOS_CON.CalculoReglamento113SinSubsEmp_(VTOTAL)
                Xcompara = IMPUESTOS_CON.ISPT - IMPUESTOS_SIN.ISPT
                If Not PTU_Diario_GRAV = 0 Then
                    FactorISR = Xcompara / PTU_Diario_GRAV
                    PTUGER_ISR = GravadoPTU * FactorISR
                Else
                    PTUGER_ISR = 0
                End If
            Else
                PTUGER_ISR = 0
            End If

            If CONCEPTOS("04A").Reglamento = 86 Then
                GravadoPTU = CONCEPTOS("04A").Total
                PTU_Diario_GRAV = GravadoPTU / 365 * 30.4
                VTOTAL = GravadoA + PTU_Diario_GRAV
                IMPUESTOS_CON.CalculoReglamento113SinSubsEmp_(VTOTAL)
                Xcompara = IMPUESTOS_CON.ISPT - IMPUESTOS_SIN.ISPT
                If Not PTU_Diario_GRAV = 0 Then
                    FactorISR = Xcompara / PTU_Diario_GRAV
                    AGUIL_ISR = GravadoPTU * FactorISR
                Else
                    AGUIL_ISR = 0
                End If
            Else
                AGUIL_ISR = 0
            End If

            If CONCEPTOS("28").Reglamento = 86 Then
                GravadoPTU = CONCEPTOS("28").Total
                PTU_Diario_GRAV = GravadoPTU / 365 * 30.4
                VTOTAL = GravadoA + PTU_Diario_GRAV
                IMPUESTOS_CON.CalculoReglamento113SinSubsEmp_(VTOTAL)
                Xcompara = IMPUESTOS_CON.ISPT - IMPUESTOS_SIN.ISPT
                If Not PTU_Diario_GRAV = 0 Then
                    FactorISR = Xcompara / PTU_Diario_GRAV
                    PPD_ISR = GravadoPTU * FactorISR
                Else
                    PPD_ISR = 0
                End If
            Else
                PPD_ISR = 0
            End If

            ' The four amounts are summed. A concept not marked with Reglamento 86 contributes 0.
            CONCEPTOS("51B").Total = PTU_ISR + AGUIL_ISR + PTUGER_ISR + PPD_ISR

        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    '-----------------5 de Septiembre de 2012--------------------
    'Se agrega el calculo de impuesto segun la tabla descargada por 
    'los usuarios del SAT
    '-----------------5 de Septiembre de 2012--------------------
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The whole table-based calculation is delegated to
            ' MOD_FUNCIONES.CalculaISRNominaSegunTabla, which receives the worker, period and
            ' concepts.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the period's income tax (IMP1), employment subsidy (CRED) and their net as
    ''' withholding (51) or negative balance (51A). It works on a monthly basis: the month's taxable
    ''' income is taxed in full and the amount already withheld this month is subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc

        '--------------20 de Diciembre de 2011--------------------
        'ISR con PER(TAX1 STAL1) deber ser el TAX1 del periodo menos el
        'Subsidio al Empleo del Periodo nada mas.
        '--------------20 de Diciembre de 2011--------------------
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim DiasTrabajador As Double      'DiasTrabajador = dias trabajados en el periodo.
            Dim DiasMensual As Double         'DiasMensual = Dias trabajados en el mes.
            Dim ISPT_PER As Double
            Dim CREDITO As Double             'CREDITO = Credito al Empleo del Periodo
            Dim ISPT_PERIODO As Double        'ISPT_PERIODO = Importe  del ISPT del Periodo.
            Dim ISPT_ACUM As Double           'ISPT_ACUM=ISPT Acumulado del Mes (TAX1-STAL1) de meses anteriores. 
            Dim ISPTPeriodoISPTPERIODO As Double 'ISPT del Periodo (sin menos el subsidio al empleo que correspondio al periodo.)
            Dim CREDITOCalculado As Double 'Se Agrega Credito Calculado para Utilizar Artificios de Credito Otorgado 18-05-2016

            ' Days worked this period; they scale the monthly figures back to the period when the
            ' period opens a month.
            DiasTrabajador = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DPXP").Total

            DiasMensual = ANUALES("DVIG").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DPXP").AcumuladoMensual

            ' When the period opens a month, its taxable income per day is projected to 30.4166
            ' days. Example: 6000 over 15 days gives 400 * 30.4166 ≈ 12166.6. Later periods use
            ' the actual month total: the current amount plus this month's accumulation.
            If PERIODO.IsMesInicio = True Then
                If DiasTrabajador > 0 Then
                    ISPT_PER = ((CONCEPTOS("PGR1").Total + CONCEPTOS("PSGR").Total) / DiasTrabajador) * 30.4166
                Else
                    ISPT_PER = 0
                End If
            Else
                ISPT_PER = (CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PSGR").Total + ANUALES("PSGR").AcumuladoMensual)
            End If

            ' A captured PGR1 replaces the taxable amount and is always projected from days, even
            ' in a mid-month period. With zero days the base becomes 0.
            If Not CONCEPTOS("PGR1").Cap1 = 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ISPT_PER = IIf(DiasTrabajador > 0, (CONCEPTOS("PGR1").Total / DiasTrabajador) * 30.4166, 0)
            ElseIf Not CONCEPTOS("PGR1").Cap2 = 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                ISPT_PER = IIf(DiasTrabajador > 0, (CONCEPTOS("PGR1").Total / DiasTrabajador) * 30.4166, 0)
            ElseIf Not CONCEPTOS("PGR1").Cap3 = 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                ISPT_PER = IIf(DiasTrabajador > 0, (CONCEPTOS("PGR1").Total / DiasTrabajador) * 30.4166, 0)
            End If

            Dim TablasIMPEMP As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_PER)
            Dim TablasCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_PER)
            Dim TablasCREDSAL As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_PER)

            Dim TablaDesdeImpuesto_IMPEMP = TablasIMPEMP.LimiteInferior
            Dim Cuota_Fija_IMPEMP = TablasIMPEMP.CuotaFija
            Dim Factor_Tabla_IMPEMP = TablasIMPEMP.Excedente / 100

            ' Tax is (base - lower limit) * marginal rate + fixed fee. Example: base 10000, lower
            ' limit 8000, 20%, fee 900 gives 2000 * 0.2 + 900 = 1300.
            ISPT_PERIODO = ((ISPT_PER - TablaDesdeImpuesto_IMPEMP) * Factor_Tabla_IMPEMP) + Cuota_Fija_IMPEMP

            ISPTPeriodoISPTPERIODO = ISPT_PERIODO

            'Se Consideran las Cantidades Correctas por Capturadas Manualmente
            If PERIODO.IsMesInicio = True Then ' 25/02/2015
                ' In a month-opening period the monthly tax is prorated to the period's days: 1300
                ' / 30.4166 * 15 ≈ 641.1. Otherwise the tax already booked this month is
                ' subtracted from the monthly tax.
                CONCEPTOS("IMP1").Total = (ISPT_PERIODO / 30.4166) * DiasTrabajador
            Else
                CONCEPTOS("IMP1").Total = (ISPT_PERIODO - (ANUALES("IMP1").AcumuladoMensual))
            End If


            '---Se agrega 12 enero 2017---
            Dim Cuota_Fija_SAL = TablasCREDSAL.CuotaFija
            ' The subsidy is the fixed fee of the table 115 row for the same base, prorated or
            ' reduced by the month's accumulated CRED just like IMP1.
            CREDITOCalculado = Cuota_Fija_SAL
            If PERIODO.IsMesInicio = True Then
                CONCEPTOS("CRED").Total = (Cuota_Fija_SAL / 30.4166) * DiasTrabajador
            Else
                CONCEPTOS("CRED").Total = (Cuota_Fija_SAL - (ANUALES("CRED").AcumuladoMensual))

            End If
            '-------------Fin agregp-----

            If Not CONCEPTOS("CRED").Cap1 = 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf Not CONCEPTOS("CRED").Cap2 = 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf Not CONCEPTOS("CRED").Cap3 = 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            ' Net for the period: tax minus subsidy. Example: 641.1 - 200 = 441.1 becomes the 51
            ' withholding, while a negative net goes to 51A as a negative amount.
            ISPT_ACUM = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            CREDITO = 0  ' 25/02/2015
            ' At month end, if tax was already withheld this month and the net is now negative, a
            ' refund goes to 890Z instead of setting 51 or 51A. When the month's tax exceeds the
            ' subsidy, the refund is the absolute difference between that excess and the tax
            ' withheld; otherwise it is everything withheld. Either way it is 0 unless
            ' Aplica_Dev_ISR is set.
            If PERIODO.IsMesFin = True And ANUALES("51").AcumuladoMensual > 0 And ISPT_ACUM < 0 Then
                CREDITO = ISPTPeriodoISPTPERIODO - CREDITOCalculado
                If CREDITO > 0 Then
                    CREDITO = CREDITO - ANUALES("51").AcumuladoMensual
                    CONCEPTOS("890Z").Total = IIf(CREDITO < 0, CREDITO * (-1), CREDITO)
                    CONCEPTOS("890Z").Total = IIf(TRABAJADOR.Aplica_Dev_ISR, CONCEPTOS("890Z").Total, 0)
                Else
                    CONCEPTOS("890Z").Total = IIf(TRABAJADOR.Aplica_Dev_ISR, ANUALES("51").AcumuladoMensual, 0)
                End If
            Else
                If ISPT_ACUM > 0 Then
                    CONCEPTOS("51").Total = ISPT_ACUM
                    CONCEPTOS("51A").Total = 0
                Else
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = ISPT_ACUM
                End If
            End If

            ' For a captured 51, the first nonzero capture wins. If all three are zero, the total
            ' is set to 0, which overrides the computed withholding.
            If CONCEPTOS("51").Capturado = True Then
                If Not CONCEPTOS("51").Cap1 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf Not CONCEPTOS("51").Cap2 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf Not CONCEPTOS("51").Cap3 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                ElseIf CONCEPTOS("51").Cap1 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                End If
            End If

            ' 51A follows the same capture rule as 51, including forcing 0 when every capture is
            ' zero.
            If CONCEPTOS("51A").Capturado = True Then
                If Not CONCEPTOS("51A").Cap1 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf Not CONCEPTOS("51A").Cap2 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf Not CONCEPTOS("51A").Cap3 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                ElseIf CONCEPTOS("51A").Cap1 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                End If
            End If

        Catch exx As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & exx.Message)
        End Try
    End Function
End Class
