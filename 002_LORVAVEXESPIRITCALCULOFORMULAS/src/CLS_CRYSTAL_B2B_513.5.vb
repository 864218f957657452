' Computes payroll concept amounts for one worker and one period: food vouchers and their
' complement, a disability subsidy, captured adjustments and the tax withholding concepts. Most
' methods read and write entries of the mCONCEPTOS collection, keyed by code strings, and use
' month accumulations from mANUALES and parameters from gPARAMS02. Results go back only through
' those entries, and the functions return no value. Several perception methods add their taxable
' part into PGR1 or PSGR, which the tax methods then read, so they must run before them. Captured
' values (Capturado, Cap1 to Cap3) override computed amounts, and any exception is shown in a
' message box naming the method, leaving whatever was already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the voucher amount for concept 45 and its exempt part, then writes the exempt
    ''' share to 49 and EX49 and adds the taxable rest to PSGR. A captured Cap1 replaces the
    ''' computed amount; otherwise only workers whose CategoriaFactor is "S" get a computed amount.
    ''' The nested With blocks add nothing here, since every member is reached through its full
    ''' variable name.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasTrabajados As Double
                        Dim DiasTrabajadosMon As Double
                        Dim DiasTrabajadosAcum As Double

                        ' Days counted in this period are the DVIG, DVAC, SEPD and DPEND totals
                        ' less DAUS net of DIASO; for example 15 + 0 + 0 + 0 − (2 − 1) gives 14.
                        DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                        DiasTrabajados -= (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)
                        ' A worker hired inside the period gets the calendar days from the hire
                        ' date to the period end, counting both ends, in place of the
                        ' concept-based count; hired on the 10th of a period ending the 15th gives
                        ' 6.
                        If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                            DiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If

                        With mANUALES
                            ' The same day count is taken from the month's earlier accumulations
                            ' in mANUALES, so DiasTrabajadosAcum is the days counted in the month
                            ' so far.
                            DiasTrabajadosMon = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            DiasTrabajadosMon -= (mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual)

                            DiasTrabajadosAcum = DiasTrabajados + DiasTrabajadosMon

                            Dim Dias_Mes As Integer
                            Dim DiasMesPeriodo As Integer
                            Dim ValeDespensa As Double
                            Dim ValeDespensaDf As Double
                            Dim ValeDespensaExento As Double
                            Dim ValeDespensaFactor As Double
                            Dim Exento As Double
                            Dim ExentoMon As Double


                            Dim SalarioMinimo As Double
                            Dim LimiteExento As Double
                            DiasMesPeriodo = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                            ' The daily base for the voucher cap follows concept 45's AplicaUma
                            ' text, which must be exactly "SI" to use UMA_Diario; the exemption
                            ' base follows the separate Exento_UMA flag, so the two bases can
                            ' differ.
                            SalarioMinimo = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            LimiteExento = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap is the daily base times 15 days plus the DPEND total, so 100
                            ' × (15 + 0) gives 1500. It is applied only to a computed amount, not
                            ' to a captured one.
                            ValeDespensaDf = SalarioMinimo * (15 + mCONCEPTOS("DPEND").Total)

                            ' Monthly exempt room is 30 days of the exemption base, less what EX49
                            ' already exempted earlier in the month, floored at zero; with a base
                            ' of 100 and 2000 already exempted, 3000 − 2000 leaves 1000.
                            ExentoMon = LimiteExento * 30
                            ExentoMon -= mANUALES("EX49").AcumuladoMensual
                            ExentoMon = IIf(ExentoMon <= 0, 0, ExentoMon)
                            'por default SOLO FACTOR SP FACTOR SALARIO
                            ValeDespensa = 0
                            ' A captured concept uses Cap1 as the voucher, with no cap from
                            ' ValeDespensaDf; a zero Cap1 yields zero, and the guard further down
                            ' then writes nothing.
                            If mCONCEPTOS("45").Capturado Then
                                If mCONCEPTOS("45").Cap1 <> 0 Then
                                    ValeDespensa = mCONCEPTOS("45").Cap1
                                Else
                                    ValeDespensa = 0
                                End If
                                ' Only the part that fits in the remaining monthly room is exempt:
                                ' 1200 against room of 1000 gives 1000 exempt.
                                If ValeDespensa > ExentoMon Then
                                    ValeDespensaExento = ExentoMon
                                Else
                                    ValeDespensaExento = ValeDespensa
                                End If

                            Else
                                ' The computed voucher is the daily salary times the days counted
                                ' in this period times the ValesDespensaSp factor; with a factor
                                ' of 0.1, 300 × 14 × 0.1 gives 420. Any other category leaves the
                                ' amount at zero.
                                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                    ValeDespensaFactor = gPARAMS02.ValesDespensaSp
                                    ValeDespensa = mTRABAJADOR.SueldoDiario * DiasTrabajados * ValeDespensaFactor
                                End If
                                ' The computed amount is capped at ValeDespensaDf before its
                                ' exempt part is measured against the monthly room.
                                If ValeDespensa > ValeDespensaDf Then
                                    ValeDespensa = ValeDespensaDf
                                End If
                                If ValeDespensa > ExentoMon Then
                                    ValeDespensaExento = ExentoMon
                                Else
                                    ValeDespensaExento = ValeDespensa
                                End If

                            End If

                            ' When the amount is zero or less, none of 45, 49, EX49 or PSGR is
                            ' touched, so they keep whatever values they held before this call.
                            If ValeDespensa > 0 Then
                                mCONCEPTOS("45").Total = ValeDespensa
                                mCONCEPTOS("45").Exento = ValeDespensaExento
                                mCONCEPTOS("49").Total = ValeDespensaExento
                                mCONCEPTOS("EX49").Total = ValeDespensaExento
                                ' The taxable remainder is added to PSGR rather than assigned, so
                                ' PSGR gathers several concepts and a second call in one run would
                                ' add it again; 1200 with 1000 exempt adds 200.
                                mCONCEPTOS("PSGR").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included so the failing record can be found; the error is not
            ' rethrown, so the calculation run carries on.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A, a complement capped at the daily base times the days counted in this
    ''' period and treated as fully taxable. It first zeroes 45A, so a failure in LoadKardexBasico
    ''' or later leaves zero rather than an earlier amount.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            Dim DiasTrabajados As Double
                            Dim DiasTrabajadosAcum As Double
                            Dim DiasTrabajadosMon As Double
                            Dim DiasDelMes As Double
                            mCONCEPTOS("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside these With blocks a leading dot refers to the innermost one,
                            ' mPERIODO, so .FechaInicial is the period's start date.
                            DiasDelMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                            DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            DiasTrabajados -= (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)
                            DiasTrabajadosMon = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            ' For the month's accumulations both DAUS and DIASO are subtracted,
                            ' whereas the period count above subtracts DAUS net of DIASO.
                            DiasTrabajadosMon -= (mANUALES("DAUS").AcumuladoMensual + mANUALES("DIASO").AcumuladoMensual)
                            DiasTrabajadosAcum = DiasTrabajados + DiasTrabajadosMon
                            Dim Dias_Mes As Integer
                            Dim ComplementoValesDf As Double
                            Dim ComplementoValesExento As Double
                            Dim ComplementoValesFactor As Double
                            Dim Exento As Double
                            Dim CANTIDAD_UMA_A_USAR As Double

                            CANTIDAD_UMA_A_USAR = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap is the daily base times the days counted this period; a base
                            ' of 100 over 15 days gives 1500.
                            ComplementoValesDf = CANTIDAD_UMA_A_USAR * DiasTrabajados

                            If mCONCEPTOS("45A").Capturado Then
                                mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap1
                            Else
                                ' Without a capture the amount is 10% of the daily salary per
                                ' counted day: 500 × 15 × 0.1 gives 750, below a 1500 cap, so it
                                ' stands. A captured Cap1 is also held to the cap below.
                                mCONCEPTOS("45A").Total = mTRABAJADOR.SueldoDiario * DiasTrabajados * 0.1
                            End If

                            If mCONCEPTOS("45A").Total > ComplementoValesDf Then
                                mCONCEPTOS("45A").Total = ComplementoValesDf
                            End If
                            ' Exento is forced to zero, so Gravado always equals the capped Total;
                            ' nothing is added to PGR1 or PSGR here.
                            mCONCEPTOS("45A").Exento = 0
                            mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 46 only when gPARAMS02.Subsidio_Incap is non-zero. The first non-zero
    ''' capture wins: Cap1 counts days paid at 40% of the daily salary, Cap2 days at the full daily
    ''' salary, and Cap3 is a fixed amount. With all three zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS("46").Cap1 <> 0 Then
                            ' .SueldoDiario reads from mTRABAJADOR, the innermost With; 300 × 0.4
                            ' × 3 days gives 360.
                            mCONCEPTOS("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                        ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                            mCONCEPTOS("46").Total = .SueldoDiario * mCONCEPTOS("46").Cap2
                        ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                            mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                        End If
                        ' A Subsidio_Incap of 1 makes the whole amount taxable and 2 makes it all
                        ' exempt; any other non-zero value sets Total but leaves Exento and
                        ' Gravado untouched. The amount is not added to PGR1 here.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS("46").Exento = 0
                            mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                            mCONCEPTOS("46").Gravado = 0
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 50 from the first non-zero of Cap1, Cap2 and Cap3 and adds it to PGR1 as fully
    ''' taxable. The addition runs even when no capture is set, adding whatever Total already held,
    ''' and it must run before the tax methods that read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("50").Cap1 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("50").Total
                mCONCEPTOS("50").Exento = 0
                mCONCEPTOS("50").Gravado = mCONCEPTOS("50").Total - mCONCEPTOS("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture priority and PGR1 addition as concept 50 to 56B; each call in a run
    ''' adds 56B into PGR1 again.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("56B").Cap1 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                ElseIf mCONCEPTOS("56B").Cap2 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap2
                ElseIf mCONCEPTOS("56B").Cap3 <> 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap3
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("56B").Total
                mCONCEPTOS("56B").Exento = 0
                mCONCEPTOS("56B").Gravado = mCONCEPTOS("56B").Total - mCONCEPTOS("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z changes anything: its Total becomes Cap1, with no exempt or taxable
    ''' split and no addition to a subtotal; otherwise Total is left as it was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("890Z").Capturado Then
                        mCONCEPTOS("890Z").Total = mCONCEPTOS("890Z").Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like the 890Z adjustment, for concept 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("590Z").Capturado Then
                        mCONCEPTOS("590Z").Total = mCONCEPTOS("590Z").Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


    'PTU se le calcula y se calcula igual el ISR ,lo hacen en dos partes de los dias
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the withholding 51B on amounts whose concepts carry Reglamento 86: 08A, 31 net
        ' of EX31, and 31A. For each one the annual amount becomes a monthly share, the extra tax
        ' that share causes on top of a 30-day salary becomes a rate, and that rate is applied to
        ' the whole amount. A captured 51B uses Cap1 instead.
        Dim Ing_Global As Double
        Dim Ing_Bruto As Double
        Dim ING_90_PTU As Double
        Dim Ing_Mensual As Double
        Dim ISR_Dif As Double
        Dim ISR_Resto_Deducid As Double
        Dim ISR_Neto_Resto_Dias As Double
        Dim ISR_Neto_90_Dias As Double

        Dim Dias_Mes As Integer

        ' Impuestos holds the baseline tax on the salary alone, and Impuestos_90 is recalculated
        ' for each concept, with its ISPT read straight after the call.
        Dim Impuestos As New CLS_IMPUESTOS
        Dim Impuestos_90 As New CLS_IMPUESTOS
        Dim Impuestos_Resto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dias_Mes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                ' The baseline is 30 days of daily salary, so 300 a day gives 9000, and it is
                ' taxed even when 51B is captured.
                Ing_Global = mTRABAJADOR.SueldoDiario * 30
                ISR_Neto_Resto_Dias = 0
                ISR_Neto_90_Dias = 0
                Impuestos.CalculoReglamento113SinSubsEmp_(Ing_Global)

                If mCONCEPTOS("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                Else
                    If mCONCEPTOS("08A").Reglamento = 86 Then
                        Ing_Bruto = mCONCEPTOS("08A").Total
                        ' The monthly share is the annual amount divided by 365 and multiplied by
                        ' 30.4, so 36500 gives 3040.
                        ING_90_PTU = (Ing_Bruto / 365) * 30.4
                        Ing_Mensual = Ing_Global + ING_90_PTU
                        Impuestos_90.CalculoReglamento113SinSubsEmp_(Ing_Mensual)

                        ' The extra tax from the share, divided by the share, gives a rate that is
                        ' applied to the full amount. If the baseline ISPT is 800 and 1400 with
                        ' the share, 36500 × 600 / 3040 gives about 7204. A zero share gives zero
                        ' and skips the division.
                        ISR_Dif = Impuestos_90.ISPT - Impuestos.ISPT
                        If ING_90_PTU <> 0 Then
                            ISR_Resto_Deducid = ISR_Dif / ING_90_PTU
                            ' The result for 08A is assigned to ISR_Neto_90_Dias, while 31 and 31A
                            ' are added into ISR_Neto_Resto_Dias below, and the two are summed at
                            ' the end.
                            ISR_Neto_90_Dias = Ing_Bruto * ISR_Resto_Deducid
                        Else
                            ISR_Neto_90_Dias = 0
                        End If
                    Else
                        ISR_Neto_90_Dias = 0
                    End If


                    If mCONCEPTOS("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 enters, its total less EX31.
                        Ing_Bruto = mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                        ING_90_PTU = (Ing_Bruto / 365) * 30.4
                        Ing_Mensual = Ing_Global + ING_90_PTU
                        Impuestos_90.CalculoReglamento113SinSubsEmp_(Ing_Mensual)
                        ISR_Dif = Impuestos_90.ISPT - Impuestos.ISPT
                        If ING_90_PTU <> 0 Then
                            ISR_Resto_Deducid = ISR_Dif / ING_90_PTU
                            ISR_Neto_Resto_Dias += Ing_Bruto * ISR_Resto_Deducid
                        Else
                            ISR_Neto_Resto_Dias += 0
                        End If
                    Else
                        ISR_Neto_Resto_Dias += 0
                    End If

                    If mCONCEPTOS("31A").Reglamento = 86 Then
                        ' 31A enters with its full total; no exempt part is removed.
                        Ing_Bruto = mCONCEPTOS("31A").Total
                        ING_90_PTU = (Ing_Bruto / 365) * 30.4
                        Ing_Mensual = Ing_Global + ING_90_PTU
                        Impuestos_90.CalculoReglamento113SinSubsEmp_(Ing_Mensual)
                        ISR_Dif = Impuestos_90.ISPT - Impuestos.ISPT
                        If ING_90_PTU <> 0 Then
                            ISR_Resto_Deducid = ISR_Dif / ING_90_PTU
                            ISR_Neto_Resto_Dias += Ing_Bruto * ISR_Resto_Deducid
                        Else
                            ISR_Neto_Resto_Dias += 0
                        End If
                    Else
                        ISR_Neto_Resto_Dias += 0
                    End If

                    ' The sum of the three contributions is floored at zero, so a lower tax with
                    ' the share never yields a negative withholding.
                    mCONCEPTOS("51B").Total = ISR_Neto_Resto_Dias + ISR_Neto_90_Dias
                    If mCONCEPTOS("51B").Total < 0 Then
                        mCONCEPTOS("51B").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates wholly to CalculaISRNominaSegunTabla in MOD_FUNCIONES; being Overridable, a
    ''' derived class can replace the calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax IMP1, credit CRED and the final withholding 51, or a negative 51A, from PGR1
    ''' plus PSGR. At month end it taxes the month's total and subtracts what was withheld earlier;
    ''' in other periods it projects the month's income to DiasProyecta days, taxes that, and scales
    ''' back to this period's days. Captures of PGR1, IMP1, CRED, 51 and 51A override computed
    ''' values where each is read.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES


                            Dim LimInf As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim Impuesto As Double
                            Dim Credito As Double
                            Dim PercGrav3d As Double
                            Dim ImpGrav3d As Double
                            Dim Mensual As Double
                            Dim SubsEmp As Double

                            Dim DiasTrabajados As Double
                            Dim DiasTrabajadosAcum As Double
                            Dim DiasTrabajadosMon As Double
                            Dim DiasTrabajadosProyecta As Double
                            Dim ISR_Amortizar As Double
                            Dim Cred_Amortizar As Double



                            DiasTrabajadosProyecta = gPARAMS02.DiasProyecta

                            ' This day count adds DIASC and subtracts DAUS alone, so it differs
                            ' from the count used for vouchers.
                            DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total
                            DiasTrabajados -= mCONCEPTOS("DAUS").Total

                            DiasTrabajadosMon = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
                            DiasTrabajadosMon -= mANUALES("DAUS").AcumuladoMensual

                            DiasTrabajadosAcum = DiasTrabajados + DiasTrabajadosMon

                            ' With no taxable income this period, IMP1, SUBS and CRED are zeroed,
                            ' and 51 and 51A are then left unchanged because Resta is zero.
                            If mCONCEPTOS("PGR1").Total + mCONCEPTOS("PSGR").Total > 0 Then
                                If mPERIODO.IsMesFin Then
                                    ' At month end Mensual is the month's full taxable income:
                                    ' earlier accumulations plus this period. IIf evaluates all
                                    ' its arguments, so in the projecting branch a zero
                                    ' DiasTrabajadosAcum gives an infinite or NaN Double rather
                                    ' than an exception before 0 is chosen.
                                    Mensual = IIf(DiasTrabajados > 0, mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total, 0)
                                Else
                                    ' In other periods, the month's income so far is divided by
                                    ' the month's days so far and projected to gParams DiasProyecta.
                                    ' For example, 6000 over 15 days with 30.4 days projected
                                    ' gives 12160. No days worked gives zero.
                                    Mensual = IIf(DiasTrabajados > 0 And DiasTrabajadosAcum > 0, (mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total) / DiasTrabajadosAcum * DiasTrabajadosProyecta, 0)
                                End If

                                ' A captured PGR1 replaces both this period's PGR1 and Mensual, so
                                ' the tax is found on the captured figure alone, without
                                ' accumulations or projection.
                                If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                                    Mensual = mCONCEPTOS("PGR1").Total
                                ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                                    Mensual = mCONCEPTOS("PGR1").Total
                                ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                                    Mensual = mCONCEPTOS("PGR1").Total
                                End If


                                ' The table rows are looked up by Mensual: the c5 row gives the
                                ' lower limit, fixed fee and percentage rate for the tax, and the
                                ' c7 row's CuotaFija gives the credit.
                                Dim c5 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Mensual)
                                Dim c6 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Mensual)
                                Dim c7 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Mensual)
                                LimInf = c5.LimiteInferior
                                CuotaFija = c5.CuotaFija
                                Excedente = c5.Excedente / 100
                                ' The tax is the excess over the lower limit times the rate plus
                                ' the fixed fee: Mensual 12160, limit 10000, rate 10 and fee 500
                                ' give 216 + 500 = 716.
                                Impuesto = (Mensual - LimInf) * Excedente + CuotaFija
                                If mPERIODO.IsMesFin Then
                                    Impuesto = Impuesto - mANUALES("IMP1").AcumuladoMensual
                                Else
                                    ' Outside month end the projected month's tax is scaled back
                                    ' to this period, so 716 / 30.4 × 15 gives about 353.29. At
                                    ' month end the tax withheld earlier in the month is
                                    ' subtracted, which can make IMP1 negative.
                                    Impuesto = Impuesto / DiasTrabajadosProyecta * DiasTrabajados
                                End If

                                mCONCEPTOS("IMP1").Total = Impuesto
                                If mCONCEPTOS("IMP1").Capturado Then
                                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                                End If
                                mCONCEPTOS("SUBS").Total = 0
                                Credito = c7.CuotaFija

                                ' At month end the credit already granted this month is subtracted
                                ' and the rest is prorated by DiasTrabajados over the period's
                                ' Dias; otherwise it is prorated over DiasProyecta like the tax.
                                If mPERIODO.IsMesFin Then
                                    Credito = Credito - mANUALES("CRED").AcumuladoMensual
                                    Credito = Credito / mPERIODO.Dias * DiasTrabajados
                                Else
                                    Credito = Credito / DiasTrabajadosProyecta * DiasTrabajados
                                End If

                                mCONCEPTOS("CRED").Total = Credito
                                If mCONCEPTOS("CRED").Capturado Then
                                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                                End If

                            Else
                                mCONCEPTOS("IMP1").Total = 0
                                mCONCEPTOS("SUBS").Total = 0
                                mCONCEPTOS("CRED").Total = 0
                            End If

                            Dim Resta As Double
                            ' A positive difference is withheld as 51 and a negative one goes into
                            ' 51A as a negative number; an exact zero leaves both as they were.
                            Resta = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                            If Resta > 0 Then
                                mCONCEPTOS("51").Total = Resta
                                mCONCEPTOS("51A").Total = 0
                            ElseIf Resta < 0 Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = Resta
                            End If


                            ' The month-end adjustment applies only when PERC is positive.
                            ' IncapTotalMensual counts the month's days, this period plus
                            ' accumulations, less DAUS and the absolute DINCAP value, so a DINCAP
                            ' stored as negative is still subtracted.
                            If mPERIODO.IsMesFin And mCONCEPTOS("PERC").Total > 0 Then
                                Dim Dias_Mes As Integer
                                Dim IncapTotalMensual As Double = 0
                                Dias_Mes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                                IncapTotalMensual += mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                                IncapTotalMensual -= mCONCEPTOS("DAUS").Total + IIf(mCONCEPTOS("DINCAP").Total < 0, mCONCEPTOS("DINCAP").Total * -1, mCONCEPTOS("DINCAP").Total)

                                IncapTotalMensual += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                                IncapTotalMensual -= mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)

                                ' When the worker takes refunds and IMP1 is negative, its absolute
                                ' value goes to 800, 51 is zeroed, and 51A becomes the credit
                                ' prorated over the month's counted days, as a negative: 300 / 31
                                ' × 28 gives about −270.97.
                                If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                                    mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                                    mCONCEPTOS("51").Total = 0
                                    mCONCEPTOS("51A").Total = ((mCONCEPTOS("CRED").Total / Dias_Mes * IncapTotalMensual) * -1)

                                    If mCONCEPTOS("PERC").Total <= 0 Then
                                        mCONCEPTOS("IMP1").Total = 0
                                        mCONCEPTOS("CRED").Total = 0
                                        mCONCEPTOS("800").Total = 0
                                    End If

                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                                    ' Without refunds a negative tax is dropped entirely: tax,
                                    ' credit, 51 and 51A all become zero.
                                    mCONCEPTOS("IMP1").Total = 0
                                    mCONCEPTOS("CRED").Total = 0
                                    mCONCEPTOS("51").Total = 0
                                    mCONCEPTOS("51A").Total = 0
                                End If
                            End If

                            ' Captures are applied last; if both 51 and 51A are captured, 51A is
                            ' applied second and wins, leaving 51 at zero.
                            If (mCONCEPTOS("51").Capturado) Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                                mCONCEPTOS("51A").Total = 0
                            End If

                            If (mCONCEPTOS("51A").Capturado) Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                            End If



                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the month's tax evenly over the periods left in the month. This period's income
    ''' times those periods, plus the month's accumulation, projects the month; tax and credit on it
    ''' less what was already accumulated are then divided by the periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim LimInf As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim Impuesto As Double
                            Dim Credito As Double
                            Dim PercGrav3d As Double
                            Dim ImpGrav3d As Double
                            Dim Mensual As Double
                            Dim SubsEmp As Double
                            Dim DiasTrabajados As Double
                            Dim DiasTrabajadosAcum As Double
                            Dim DiasTrabajadosMon As Double

                            Dim Secuencia As Integer

                            ' The periods left include this one: SecuenciasMes 4 and
                            ' SecuenciaActual 2 give 3, and a zero or negative result becomes 1 so
                            ' the later divisions never use zero.
                            Secuencia = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If (Secuencia <= 0) Then
                                Secuencia = 1
                            End If
                            If mCONCEPTOS("PGR1").Capturado = True Then
                                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                                Mensual = mCONCEPTOS("PGR1").Total
                            Else
                                ' Without a capture, 1000 this period × 3 plus 1500 accumulated
                                ' projects a month of 4500. A captured PGR1 is taken as the
                                ' monthly figure itself.
                                Mensual = (mCONCEPTOS("PGR1").Total * Secuencia) + mANUALES("PGR1").AcumuladoMensual
                            End If

                            ' The test uses PGR1 after any capture; PSGR takes no part in this
                            ' projection.
                            If mCONCEPTOS("PGR1").Total > 0 Then

                                Dim c5 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Mensual)
                                Dim c6 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Mensual)
                                Dim c7 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Mensual)

                                If mCONCEPTOS("IMP1").Capturado = True Then
                                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                                Else
                                    LimInf = c5.LimiteInferior
                                    CuotaFija = c5.CuotaFija
                                    Excedente = c5.Excedente / 100
                                    Impuesto = (Mensual - LimInf) * Excedente + CuotaFija
                                    ' The tax on the projected month less IMP1 already
                                    ' accumulated, so 900 − 300 leaves 600.
                                    mCONCEPTOS("IMP1").Total = Impuesto - mANUALES("IMP1").AcumuladoMensual
                                End If
                                If mCONCEPTOS("CRED").Capturado = True Then
                                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                                Else
                                    Credito = c7.CuotaFija
                                    mCONCEPTOS("CRED").Total = Credito - mANUALES("CRED").AcumuladoMensual
                                End If

                                ' The division by Secuencia also runs after captures, so a
                                ' captured IMP1 or CRED is split as well: 600 / 3 gives 200 for
                                ' this period.
                                mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / Secuencia
                                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / Secuencia

                            Else
                                mCONCEPTOS("IMP1").Total = 0
                                mCONCEPTOS("CRED").Total = 0
                                mCONCEPTOS("SUBS").Total = 0
                            End If
                            Dim Resta As Double
                            Resta = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                            If Resta > 0 Then
                                mCONCEPTOS("51").Total = Resta
                                mCONCEPTOS("51A").Total = 0
                            ElseIf Resta < 0 Then
                                mCONCEPTOS("51").Total = 0
                                mCONCEPTOS("51A").Total = Resta
                            End If


                            ' A captured 51 takes the first non-zero of Cap1, Cap2 and Cap3,
                            ' keeping the computed value if all are zero, and always clears 51A;
                            ' the 51A capture runs after it and wins if both are set.
                            If mCONCEPTOS("51").Capturado Then
                                If mCONCEPTOS("51").Cap1 <> 0 Then
                                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                                ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                                ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                                End If
                                mCONCEPTOS("51A").Total = 0
                            End If

                            If mCONCEPTOS("51A").Capturado Then
                                If mCONCEPTOS("51A").Cap1 <> 0 Then
                                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                                ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                                ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                                End If
                                mCONCEPTOS("51").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto in MOD_FUNCIONES, passing the Operacion text
    ''' through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


End Class
