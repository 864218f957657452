' Computes one worker's payroll concepts for one period: grocery vouchers and their complement,
' incapacity subsidy, manual adjustments, PTU-related withholding and income tax. Every method
' reads and writes entries of the shared concept collection by string code, mixing current-period
' totals with month-to-date values (AcumuladoMensual) from the second collection and global
' parameters in gPARAMS02. p_45, p_50 and p_56B add to PGR1 or PSGR. d_51_ISPT_ and
' d_51_ISPT_Proyecta read those totals, so an amount is taxed only if its method ran first. Each
' method catches its own exceptions and shows them in a message box instead of raising them.
Imports LORVAVEX.Logic.Impuestos

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the voucher amount (concept 45) and its exempt part, and passes the exempt part to
    ''' 49 and EX49 and the taxable rest to PSGR. A captured amount is used as is. Otherwise the
    ''' amount follows the worker's category, company code and factor type, and is capped by a
    ''' monthly limit based on the UMA or minimum wage.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim diasactuales As Double = 0
                Dim DiasTrabajados As Double
                Dim MontoMensual As Double
                Dim Exento As Double
                Dim DiasMesCal As Integer
                Dim MontoExentoAnual As Double
                Dim Total As Double
                Dim Tasa As Double
                Dim TotalDias As Double
                Dim ValesMensual As Double = 0
                ' Counts the period's paid days. For example DVIG 15, DAUS 2 and DIASO 1 give 15 -
                ' (2 - 1) = 14, because DIASO days are given back out of the absences.
                diasactuales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                diasactuales = diasactuales - (.Item("DAUS").Total - .Item("DIASO").Total)

                ' A worker hired inside the period counts only from the hire date, and any
                ' absences are ignored. Hired on the 10th with the period ending on the 15th gives
                ' DateDiff 5 + 1 = 6 days.
                If T.FechaIngreso >= P.FechaInicial And T.FechaIngreso <= P.FechaFinal Then
                    diasactuales = DateDiff(DateInterval.Day, T.FechaIngreso, P.FechaFinal) + 1
                End If
                ' Uses the same formula on the month-to-date totals. TotalDias, the whole month's
                ' days, is what the month-end company rules use for proration.
                DiasTrabajados = A.Item("DVIG").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual
                DiasTrabajados = DiasTrabajados - (A.Item("DAUS").AcumuladoMensual - A.Item("DIASO").AcumuladoMensual)

                TotalDias = diasactuales + DiasTrabajados

                ' Gets the calendar days of the period's starting month (28 to 31), which is the
                ' divisor for the fixed-amount company rules.
                DiasMesCal = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
                Dim BaseCal As Double
                ' The cap base and the exempt base are chosen on their own: AplicaUma is compared
                ' with the text "SI", while Exento_UMA is read as a flag.
                BaseCal = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim BaseCalExento As Double
                BaseCalExento = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Sets the monthly cap to 15 days of the base, plus one day for each DPEND day in
                ' the current period.
                MontoMensual = BaseCal * (15 + .Item("DPEND").Total)
                ' Sets the exempt room to 30 days of base minus what EX49 has already exempted
                ' this month, never below zero. With a base of 100 and 2000 already used, 3000 -
                ' 2000 = 1000 remains.
                MontoExentoAnual = BaseCalExento * 30
                MontoExentoAnual = MontoExentoAnual - A.Item("EX49").AcumuladoMensual
                MontoExentoAnual = IIf(MontoExentoAnual <= 0, 0, MontoExentoAnual)

                Total = 0
                ' A captured Cap1 is taken without the MontoMensual cap, and only the exempt limit
                ' applies to it. A Cap1 of zero leaves Total at 0, so nothing is written further
                ' down.
                If .Item("45").Capturado = True Then
                    If .Item("45").Cap1 <> 0 Then
                        Total = .Item("45").Cap1
                    Else
                        Total = 0
                    End If
                    If Total > MontoExentoAnual Then Exento = MontoExentoAnual Else Exento = Total
                Else
                    '' desgrava
                    If T.CategoriaFactor.Trim = "S" Then
                        ' Category S workers outside the five listed company codes get a rate on
                        ' their salary for the current days. The listed codes each have a fixed
                        ' rule below.
                        If T.ClaveCompania.Trim <> "009" And T.ClaveCompania.Trim <> "012" And T.ClaveCompania.Trim <> "002" And T.ClaveCompania.Trim <> "003" And T.ClaveCompania.Trim <> "006" Then
                            'desgrava 
                            Tasa = gPARAMS02.ValesDespensaSp
                            ' For example a SueldoDiario of 500, 14 days and a rate of 0.1 give
                            ' 700, before the monthly cap.
                            Total = T.SueldoDiario * diasactuales * Tasa
                        Else
                            ' Code 009 prorates a fixed monthly amount that depends on the factor
                            ' type. In a 31-day month with 15 days, SPB gives 135 / 31 * 15 ≈
                            ' 65.32. Any other factor type leaves Total at 0.
                            If T.ClaveCompania.Trim = "009" And T.TipoFactor.Trim = "SPB" Then
                                Total = 135 / DiasMesCal * diasactuales
                            End If
                            If T.ClaveCompania.Trim = "009" And T.TipoFactor.Trim = "SNB" Then
                                Total = 350 / DiasMesCal * diasactuales
                            End If
                            If T.ClaveCompania.Trim = "012" Then
                                ' Code 012 prorates a parameter amount over the period's own days,
                                ' and DIASO days count as paid here.
                                Total = gPARAMS02.ValesDespensaSc / P.Dias * (diasactuales + .Item("DIASO").Total)
                            End If

                            ' Code 006 pays only at month end, prorating 250 minus what concept 45
                            ' has already paid this month over the month's days.
                            If T.ClaveCompania.Trim = "006" And P.IsMesFin = True Then
                                ValesMensual = 250 - A.Item("45").AcumuladoMensual
                                Total = ValesMensual / DiasMesCal * TotalDias + (.Item("DIASO").Total + A.Item("DIASO").AcumuladoMensual)
                            End If

                            ' Code 002 pays a flat amount only at month end. SPA needs at least 21
                            ' month days and SNA needs more than 21, otherwise Total stays 0.
                            If T.ClaveCompania.Trim = "002" And P.IsMesFin = True And T.TipoFactor.Trim = "SPA" And TotalDias >= 21 Then
                                Total = 440
                            End If

                            If T.ClaveCompania.Trim = "002" And P.IsMesFin = True And T.TipoFactor.Trim = "SNA" And TotalDias > 21 Then
                                Total = 470
                            End If
                            '---------------------------'
                            If T.ClaveCompania.Trim = "003" And P.IsMesFin = True Then
                                ' Code 003 pays only at month end. With 31 calendar days and 28
                                ' worked days, 530 / 31 * 28 ≈ 478.71.
                                Total = 530 / DiasMesCal * TotalDias
                            End If
                        End If
                    Else
                        '
                        'como el 91% 
                        If T.ClaveCompania.Trim <> "009" Then
                            'desgrava
                            Tasa = gPARAMS02.ValesDespensaCp
                            ' Non-S categories apply the parameter rate to current days plus DIASO
                            ' days, except code 009, which takes a flat 8% of salary for the
                            ' current days.
                            Total = T.SueldoDiario * (diasactuales + .Item("DIASO").Total) * Tasa
                        Else
                            If T.ClaveCompania.Trim = "009" Then
                                Total = T.SueldoDiario * 0.08 * diasactuales
                            End If
                        End If
                    End If

                    ' The monthly cap applies only to calculated amounts, never to captured ones.
                    If Total > MontoMensual Then
                        Total = MontoMensual
                    End If

                    ' Exempt is the lower of the amount and the remaining monthly exempt room, so
                    ' EX49's month-to-date total never goes past 30 days of base.
                    If Total > MontoExentoAnual Then Exento = MontoExentoAnual Else Exento = Total
                End If

                ' With a zero or negative total nothing is written, so 45, 49, EX49 and PSGR keep
                ' the values they had on entry.
                If Total > 0 Then
                    .Item("45").Total = Total
                    .Item("45").Exento = Exento
                    .Item("49").Total = Exento
                    .Item("EX49").Total = Exento
                    ' PSGR is added to, not set, so each call on the same collection adds the
                    ' taxable part again.
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If
            End With
        Catch ex As Exception
            ' The error is only shown, with the worker's key. Any concepts already written before
            ' the failure keep their values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the voucher complement (45A) as 10% of salary for the current period's days, or a
    ''' captured Cap1. Both are capped at the UMA or minimum-wage base times the same days. The
    ''' whole amount is treated as taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim P As CLS_PERIODO = mPERIODO
                ' Clears 45A first, so a failure further down leaves zero and not a stale value.
                .Item("45A").Total = 0
                T.LoadKardexBasico()
                Dim ExentoTope As Double
                Dim HorasDomingo As Double
                Dim DiasMesCal As Double
                Dim Horas As Double
                DiasMesCal = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

                ' Despite their names, Horas and HorasDomingo hold day counts built from the same
                ' day concepts as in p_45.
                Horas = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Horas = Horas - (.Item("DAUS").Total - .Item("DIASO").Total)
                HorasDomingo = A.Item("DVIG").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual
                HorasDomingo = HorasDomingo - (A.Item("DAUS").AcumuladoMensual + A.Item("DIASO").AcumuladoMensual)
                Dim TotalHoras As Double
                TotalHoras = Horas + HorasDomingo

                Dim BaseCal As Double
                BaseCal = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The cap uses only the current period's days. For example a base of 100 and 14
                ' days give 1400.
                ExentoTope = BaseCal * Horas

                ' A captured Cap1 replaces the calculation but is still capped. Calculated: 500
                ' salary * 14 days * 0.1 = 700, which is below a 1400 cap.
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    .Item("45A").Total = T.SueldoDiario * Horas * 0.1
                End If
                If .Item("45A").Total > ExentoTope Then
                    .Item("45A").Total = ExentoTope
                End If

                ' No part is exempt, so Gravado equals Total. Unlike p_45, nothing is added to
                ' PSGR or PGR1.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays the incapacity subsidy (46) only when the Subsidio_Incap parameter is nonzero, then
    ''' marks it fully taxable (option 1) or fully exempt (option 2).
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR

                ' Any nonzero value other than 1 or 2 still calculates Total but leaves Exento and
                ' Gravado as they were.
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    '----- Calcula -----------------------------------------------------------
                    '-------------------------------------------------------------------------
                    If .Item("46").Cap1 <> 0 Then
                        ' The first nonzero capture wins. Cap1 is days paid at 40% (400 salary *
                        ' 0.4 * 3 days = 480), Cap2 is days at full salary, and Cap3 is a fixed
                        ' amount. If all three are zero, Total keeps its earlier value.
                        .Item("46").Total = T.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = T.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    '---- Si es OPCION = 1 el subsidio es GRAVADO totalmente
                    ''--        marcar .TIPO_EXENTO=0 y .TIPO_GRAVADO=1
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    '---- Si es OPCION = 2 el subsidio es EXENTO totalmente
                    ''--        marcar .TIPO_EXENTO=0 y .TIPO_GRAVADO=0
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the net-salary adjustment (50) from the first nonzero capture, adds it to the taxable
    ''' base PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Double, Base As Double, DiasMes As Integer, Tope As Double
        Dim Exento As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            mCON = mCONCEPTOS
            With mCON

                ' Cap1 comes first, then Cap2, then Cap3. If all are zero, Total keeps what it
                ' already held, and that value is still added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If


                ' The ISR methods read PGR1, so this adjustment is taxed only if this method runs
                ' before them. Each call adds again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture-priority, PGR1 and fully-taxable pattern as p_50, here for concept
    ''' 56B.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Sets adjustment 890Z only when it is captured, and only from Cap1. When not captured, Total
    ''' is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ''----Captura Usuario----------------------------------------------
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like p_890Z_AJUSTE_, but for deduction 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the withholding 51B on PTU and similar amounts marked with Reglamento 86. For each
    ''' marked concept it finds the effective tax rate of its monthly share on top of the monthly
    ''' salary, then applies that rate to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim SalarioBase As Double
        Dim CalculoMensualPtu As Double
        Dim ISPT_mensual_Base As Double
        Dim ISPT_mensual_Ptu As Double
        Dim X As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim XPtu As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim XBase As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim sbc As Double
        Dim PTU As Double
        Dim Tasa As Double
        Dim ImpPtu As Double
        Dim diasMes As Integer
        Try
            mCON = mCONCEPTOS
            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Builds the monthly salary from 30 days, while the PTU share below uses 30.4 days.
            SalarioBase = mTRABAJADOR.SueldoDiario * 30
            ISPT_mensual_Base = 0
            ISPT_mensual_Ptu = 0
            ' X keeps the tax on salary alone. Each concept's extra tax is the difference from
            ' this baseline.
            X.CalculoReglamento113SinSubsEmp_(SalarioBase)
            With mCON
                ' A captured 51B replaces the whole calculation, including the zero floor.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        PTU = .Item("08A").Total
                        '---para PTU--------------
                        CalculoMensualPtu = PTU / 365 * 30.4
                        ' Adds the monthly share to the salary. For example a PTU of 36500 gives
                        ' 36500 / 365 * 30.4 = 3040.
                        sbc = SalarioBase + CalculoMensualPtu
                        XPtu.CalculoReglamento113SinSubsEmp_(sbc)
                        '-------------------------
                        ImpPtu = XPtu.ISPT - X.ISPT
                        ' If the extra tax on 3040 is 608, the rate is 0.2 and the withholding on
                        ' the full 36500 is 7300. A zero share skips the division.
                        If CalculoMensualPtu <> 0 Then
                            Tasa = ImpPtu / CalculoMensualPtu
                            ISPT_mensual_Ptu = PTU * Tasa
                        Else
                            ISPT_mensual_Ptu = 0
                        End If

                    Else
                        ISPT_mensual_Ptu = 0
                    End If

                    ' Concept 31 is taxed only on its non-exempt part, its Total minus the EX31
                    ' Total.
                    If .Item("31").Reglamento = 86 Then
                        '---para Base + Asim--------------
                        PTU = .Item("31").Total - .Item("EX31").Total

                        CalculoMensualPtu = PTU / 365 * 30.4
                        sbc = SalarioBase + CalculoMensualPtu
                        XPtu.CalculoReglamento113SinSubsEmp_(sbc)
                        '-------------------------
                        ImpPtu = XPtu.ISPT - X.ISPT
                        If CalculoMensualPtu <> 0 Then
                            Tasa = ImpPtu / CalculoMensualPtu
                            ISPT_mensual_Base = ISPT_mensual_Base + (PTU * Tasa)
                        Else
                            ISPT_mensual_Base = ISPT_mensual_Base + 0
                        End If

                    Else
                        ISPT_mensual_Base = ISPT_mensual_Base + 0
                    End If


                    ' Concept 31A is taken in full. Its result adds to the same running sum as 31,
                    ' while 08A's is kept apart.
                    If .Item("31A").Reglamento = 86 Then
                        '---para Asimilados--------------
                        PTU = .Item("31A").Total 'puede ser cap o capturado
                        CalculoMensualPtu = PTU / 365 * 30.4
                        sbc = SalarioBase + CalculoMensualPtu
                        XPtu.CalculoReglamento113SinSubsEmp_(sbc)
                        '-------------------------
                        ImpPtu = XPtu.ISPT - X.ISPT
                        If CalculoMensualPtu <> 0 Then
                            Tasa = ImpPtu / CalculoMensualPtu
                            ISPT_mensual_Base = ISPT_mensual_Base + (PTU * Tasa)

                        Else
                            ISPT_mensual_Base = ISPT_mensual_Base + 0
                        End If

                    Else
                        ISPT_mensual_Base = ISPT_mensual_Base + 0
                    End If
                    ' The three parts are added together, and a negative sum is set to zero.
                    .Item("51B").Total = ISPT_mensual_Base + ISPT_mensual_Ptu
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the table-based ISR calculation to CalculaISRNominaSegunTabla. This wrapper only adds
    ''' the message-box error handling.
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
    ''' Works out monthly ISR (IMP1) and employment credit (CRED) from the tax tables. Mid-month it
    ''' projects the taxable income to a full month and prorates back to the period's days. At month
    ''' end it takes the real monthly total and subtracts what has already been withheld. The net
    ''' result goes to 51 (tax) or 51A (negative credit balance).
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim DiasMes As Double = gPARAMS02.DiasProyecta
                Dim LimiteInferior As Double
                Dim Cuota As Double
                Dim Excedente As Double
                Dim GravadoMensual As Double
                Dim ImpuestoMensual As Double
                Dim CreditoMensual As Double
                Dim NetoDelMes As Double
                Dim TablasImpuestos113 As CLS_TABLAS_IMPUESTOS
                Dim TablasImpuestos114 As CLS_TABLAS_IMPUESTOS
                Dim TablasImpuestos115 As CLS_TABLAS_IMPUESTOS
                Dim DiasAcumulados As Double

                DiasAcumulados = 0
                ' The current period's taxable days, including DIASC and minus absences. Unlike
                ' p_45, DIASO is not added back.
                DiasAcumulados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasAcumulados -= .Item("DAUS").Total

                Dim GA As Double
                ' The same day formula applied to the month-to-date totals. Added to the current
                ' days, it gives the projection divisor.
                GA = A.Item("DVIG").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("DIASC").AcumuladoMensual
                GA = GA - A.Item("DAUS").AcumuladoMensual


                Dim DiasGravados As Double
                DiasGravados = DiasAcumulados + GA
                ' With no taxable income in PGR1 or PSGR, the tax and credit are set to zero and
                ' only the net and capture steps run.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                    '------ Calcula ----------------------------------------------------------
                    '-------------------------------------------------------------------------
                    '------ Gravado MENSUAL ---------------------------------------------------------
                    If P.IsMesFin Then
                        ' At month end the real monthly base is used: month-to-date plus current
                        ' PGR1 and PSGR. It is zero if the current period has no days.
                        GravadoMensual = IIf(DiasAcumulados > 0, A.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + A.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' IIf evaluates both branches, so this division runs even when
                        ' DiasAcumulados is 0. A zero divisor in Double gives Infinity or NaN
                        ' instead of an error, and the 0 branch is the one kept.
                        GravadoMensual = IIf(DiasAcumulados > 0, (A.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + A.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasGravados * DiasMes, 0)
                    End If

                    ' A nonzero capture replaces both PGR1 and the monthly base, skipping the
                    ' projection. Cap1 comes first, then Cap2, then Cap3.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        GravadoMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        GravadoMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        GravadoMensual = .Item("PGR1").Total
                    End If

                    '------ Gravado MENSUAL ---------------------------------------------------------

                    '------ Calcula ----------------------------------------------------------
                    'ISPT

                    TablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoMensual)
                    TablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoMensual)
                    TablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoMensual)

                    ' The row from table 113 for this income gives the lower limit, the fixed fee
                    ' and the rate on the excess, given as a percentage.
                    LimiteInferior = TablasImpuestos113.LimiteInferior
                    Cuota = TablasImpuestos113.CuotaFija
                    Excedente = TablasImpuestos113.Excedente / 100

                    ' For example a base of 12160, a lower limit of 10000, a 20% rate and a fee of
                    ' 1000 give 2160 * 0.2 + 1000 = 1432.
                    ImpuestoMensual = ((GravadoMensual - LimiteInferior) * Excedente) + Cuota
                    ' At month end the tax already withheld this month is subtracted. Mid-month
                    ' the monthly tax is prorated: 1432 / 30.4 * 15 ≈ 706.58.
                    If P.IsMesFin Then
                        ImpuestoMensual = ImpuestoMensual - A.Item("IMP1").AcumuladoMensual
                    Else
                        ImpuestoMensual = ImpuestoMensual / DiasMes * DiasAcumulados
                    End If
                    .Item("IMP1").Total = ImpuestoMensual

                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    .Item("SUBS").Total = 0

                    'Credito ¿SUBSIDIO?
                    CreditoMensual = TablasImpuestos115.CuotaFija
                    ' The credit is the fixed fee from table 115. At month end, what was already
                    ' credited is subtracted, and the rest is prorated over the period's own days,
                    ' P.Dias, not DiasProyecta.
                    If P.IsMesFin Then
                        CreditoMensual = CreditoMensual - A.Item("CRED").AcumuladoMensual
                        CreditoMensual = CreditoMensual / P.Dias * DiasAcumulados
                    Else
                        CreditoMensual = CreditoMensual / DiasMes * DiasAcumulados
                    End If
                    .Item("CRED").Total = CreditoMensual

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                '------ Calcula ----------------------------------------------------------
                NetoDelMes = .Item("IMP1").Total - .Item("CRED").Total
                ' Tax above the credit goes to 51 and a surplus credit goes to 51A as a negative
                ' value. When they are exactly equal, neither is written and both keep their
                ' earlier values.
                If NetoDelMes > 0 Then
                    .Item("51").Total = NetoDelMes
                    .Item("51A").Total = 0
                ElseIf NetoDelMes < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = NetoDelMes
                End If

                ' This month-end step only runs when there are perceptions. The day count takes
                ' out absences and incapacity days, using the absolute value of DINCAP, from both
                ' current and month-to-date totals.
                If P.IsMesFin = True And .Item("PERC").Total > 0 Then
                    Dim DiasMesCal As Integer = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
                    Dim DiasWhereProyect As Double = 0

                    DiasWhereProyect += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    DiasWhereProyect -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                    DiasWhereProyect += A.Item("DVIG").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual
                    DiasWhereProyect -= A.Item("DAUS").AcumuladoMensual + IIf(A.Item("DINCAP").AcumuladoMensual < 0, A.Item("DINCAP").AcumuladoMensual * -1, A.Item("DINCAP").AcumuladoMensual)

                    ' Refunds only happen when IMP1 is negative and the worker allows them. The
                    ' refund goes to 800 as a positive amount, and 51A becomes the credit prorated
                    ' over those days, stored as a negative value.
                    If T.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then

                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / DiasMesCal * DiasWhereProyect * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf T.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        ' If the worker does not allow refunds, a negative tax clears tax, credit
                        ' and both results.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                End If

                '------ Calcula ----------------------------------------------------------
                '------ Captura USuario --------------------------------------------------
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                ' Captures are applied last and override everything before them. If both are
                ' captured, 51A runs second and wins, leaving 51 at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
                '------ Captura USuario --------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out ISR by projection over pay sequences. The current taxable income is multiplied by
    ''' the sequences left in the month and added to month-to-date income. The tax and credit still
    ''' owed for that month are then spread evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim LimiteInferior As Double
                Dim Cuota As Double
                Dim Excedente As Double
                Dim GravadoMensual As Double
                Dim ImpuestoMensual As Double
                Dim CreditoMensual As Double
                Dim NetoDelMes As Double
                Dim TablasImpuestos113 As CLS_TABLAS_IMPUESTOS
                Dim TablasImpuestos114 As CLS_TABLAS_IMPUESTOS
                Dim TablasImpuestos115 As CLS_TABLAS_IMPUESTOS
                Dim TasaProyectada As Integer
                ' Counts the remaining sequences, including the current one. With 4 in the month
                ' and the 2nd current this is 3, and it is never below 1, so the divisions below
                ' stay safe.
                TasaProyectada = P.SecuenciasMes - P.SecuenciaActual + 1
                If TasaProyectada <= 0 Then TasaProyectada = 1

                ' A captured PGR1 becomes the whole monthly base, with no projection and no
                ' month-to-date amount added.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    GravadoMensual = .Item("PGR1").Total
                Else
                    ' For example a current PGR1 of 3000, 3 remaining sequences and 3000
                    ' month-to-date give a projected 12000.
                    GravadoMensual = ((.Item("PGR1").Total * TasaProyectada) + A.Item("PGR1").AcumuladoMensual)
                End If

                ' Only PGR1 is checked here, and PSGR plays no part in this projection.
                If .Item("PGR1").Total > 0 Then

                    'ISPT
                    TablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoMensual)
                    TablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoMensual)
                    TablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoMensual)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = TablasImpuestos113.LimiteInferior
                        Cuota = TablasImpuestos113.CuotaFija
                        Excedente = TablasImpuestos113.Excedente / 100

                        ImpuestoMensual = ((GravadoMensual - LimiteInferior) * Excedente) + Cuota
                        .Item("IMP1").Total = ImpuestoMensual - A.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        CreditoMensual = TablasImpuestos115.CuotaFija
                        .Item("CRED").Total = CreditoMensual - A.Item("CRED").AcumuladoMensual
                    End If

                    ' Both captured and calculated values are divided by the remaining sequences.
                    ' A remaining tax of 1432 - 400 = 1032 over 3 gives 344 this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / TasaProyectada
                    .Item("CRED").Total = .Item("CRED").Total / TasaProyectada

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' Splits the net between 51 and 51A as in d_51_ISPT_. A net of exactly zero leaves
                ' both unchanged.
                NetoDelMes = .Item("IMP1").Total - .Item("CRED").Total
                If NetoDelMes > 0 Then
                    .Item("51").Total = NetoDelMes
                    .Item("51A").Total = 0
                ElseIf NetoDelMes < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = NetoDelMes
                End If

                ' The first nonzero capture among Cap1, Cap2 and Cap3 wins. If all are zero, the
                ' calculated Total stays, but the other result is still cleared.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
