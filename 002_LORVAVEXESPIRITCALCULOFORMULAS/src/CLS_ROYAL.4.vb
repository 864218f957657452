' Computes one worker's payroll concepts for a period: savings-fund refunds, food vouchers,
' incapacity subsidy, net-pay adjustment and several income-tax withholding variants. Every method
' reads and writes entries of the shared concept collection, keyed by code strings such as "44",
' "PGR1" or "51B", so call order matters: p_50 adds to PGR1 before the tax methods read it, and
' p_44 resets EX44 before p_44A adds to it. No function assigns a return value, so each works only
' through these side effects. Any exception is shown in a message box and swallowed, leaving
' whatever totals were already written.
Imports System.Windows.Forms

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

#Region "PRESTACIONES DEVENGADAS        4"


    ''' <summary>
    ''' Sets the worker's savings-fund refund (concept 44) and records it as fully exempt. A
    ''' captured amount wins; otherwise the refund comes from the balance keyed "54".
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            mCOLECCION = mANUALES
            oCONCEPTO = mCONCEPTOS("44")
            ' Captured values are tried in order Cap1, Cap2, Cap3, and the first nonzero one
            ' becomes the total. If all three are zero, the total is 0.
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' With no captured value and no "54" balance, Total keeps whatever it already
                ' held.
                If mSALDOS("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54").Saldo
                End If

            End If
            ' The whole refund is exempt, so Gravado always comes out 0.
            oCONCEPTO.Exento = oCONCEPTO.Total
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
            ' EX44 is overwritten here and only added to by p_44A, so this method must run first
            ' or the company part is lost.
            mCONCEPTOS("EX44").Total = oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings-fund refund (concept 44A). It mirrors p_44, using the "54A"
    ''' balance, and adds its exempt amount to EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO, oCONCEPTO2 As CLS_CONCEPTO
        Try
            mCOLECCION = mANUALES
            oCONCEPTO = mCONCEPTOS("44A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else


                If mSALDOS("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If
            oCONCEPTO.Exento = oCONCEPTO.Total
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
            oCONCEPTO2 = mCONCEPTOS("EX44")
            oCONCEPTO2.Total += oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes food vouchers (concept 45) and their exempt part, only in the period that closes
    ''' the month. Other periods zero the total.
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim dias As Double
        Dim a As Double
        Dim smdia, exentovales, f, smmes, vales, UMA, UMD As Double
        Dim Minimo, UFG As Double
        Dim pvales As CLS_PERIODO
        Dim ptrabajador As CLS_TRABAJADORc

        Try

            pvales = mPERIODO
            ptrabajador = mTRABAJADOR
            mCOLECCION = mCONCEPTOS

            If mPERIODO.IsMesFin Then

                ' Days counted for the month: current and earlier valid and vacation days, plus
                ' pending days and DPXP days from this period.
                dias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + ptrabajador.DVIG_anterior + ptrabajador.DVAC_anterior + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DPXP").Total

                ' IIf evaluates both arguments, but only one is kept: the UMA daily value when the
                ' worker has Aplica_Uma = "SI", otherwise the minimum wage. This daily base later
                ' caps the exempt amount.
                smdia = IIf(ptrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                UMD = smdia * 15.2
                UMD = Math.Round(UMD, 0)

                ' A captured voucher amount replaces the computed one. Only Cap1 is read, and 0
                ' there means no vouchers.
                If mCONCEPTOS("45").Capturado Then
                    If mCONCEPTOS("45").Cap1 <> 0 Then
                        exentovales = mCONCEPTOS("45").Cap1
                    Else
                        exentovales = 0
                    End If
                Else
                    ' A last movement of type A or R inside the period replaces the day count with
                    ' days from that movement to period end, inclusive. A movement on the 20th of
                    ' a month ending on the 31st gives 12 days.
                    If ((ptrabajador.UltimoMovimiento = "A") Or (ptrabajador.UltimoMovimiento = "R")) And ((ptrabajador.FechaUltimoMov >= pvales.FechaInicial) And (ptrabajador.FechaUltimoMov <= pvales.FechaFinal)) Then
                        'si no esta activo el trabajador sacamos el numero de dias trabajados
                        dias = DateDiff(DateInterval.DayOfYear, ptrabajador.FechaUltimoMov, pvales.FechaFinal) + 1
                    End If

                    ' Worker types SA and SB use the ValesDespensaSc amount; every other type uses
                    ' ValesDespensaCc.
                    If ptrabajador.TipoTrabajador.Trim = "SA" Or ptrabajador.TipoTrabajador.Trim = "SB" Then
                        f = gPARAMS02.ValesDespensaSc
                        a = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Prorates the monthly amount by days. An amount of 1000 in a 30-day month
                        ' with 15 days gives 500, and results above the monthly amount are cut
                        ' back to it.
                        exentovales = f / a * dias
                        If exentovales > f Then exentovales = f
                    Else
                        f = gPARAMS02.ValesDespensaCc
                        a = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        exentovales = f / a * dias
                        If exentovales > f Then exentovales = f
                    End If
                End If 'de captura

                ' Rounds to whole units, but only a fraction above .5 rounds up. So 500.6 becomes
                ' 501, while 500.5 becomes 500.
                If exentovales - Decimal.Truncate(exentovales) > 0.5 Then
                    exentovales = Decimal.Truncate(exentovales) + 1
                Else
                    exentovales = Decimal.Truncate(exentovales)
                End If

                mCONCEPTOS("45").Total = exentovales

                'calculo del exento
                UMA = smdia * dias
                ' Exempt is the lesser of the voucher total and the daily base times days. A total
                ' of 1000 with base 100 and 8 days gives 800 exempt and 200 taxable. The same
                ' exempt figure goes to EX49.
                UFG = IIf(mCONCEPTOS("45").Total <= UMA, mCONCEPTOS("45").Total, UMA)
                mCONCEPTOS("EX49").Total = UFG
                mCONCEPTOS("45").Exento = UFG
                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento
            Else
                mCONCEPTOS("45").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & ptrabajador.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the incapacity subsidy (concept 46) from captured days or amounts and marks it as
    ''' exempt or taxable according to a global setting.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLECCION = mCONCEPTOS
            ' A setting of 0 disables the subsidy, and the concept's totals are left as they were.
            If gPARAMS02.Subsidio_Incap = 0 Then
                Exit Function
            End If

            ' Cap1 counts days paid at 40% of daily wage (500 daily for 3 days gives 600). Cap2
            ' counts days at full wage, and Cap3 is a direct amount. If all three are zero, Total
            ' is left unchanged.
            If mCOLECCION("46").Cap1 <> 0 Then
                mCOLECCION("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * mCOLECCION("46").Cap1
            ElseIf mCOLECCION("46").Cap2 <> 0 Then
                mCOLECCION("46").Total = mTRABAJADOR.SueldoDiario * mCOLECCION("46").Cap2
            ElseIf mCOLECCION("46").Cap3 <> 0 Then
                mCOLECCION("46").Total = mCOLECCION("46").Cap3
            End If

            ' A setting of 1 makes the whole subsidy taxable; any other nonzero setting makes it
            ' all exempt.
            mCOLECCION("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCOLECCION("46").Total)
            mCOLECCION("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCOLECCION("46").Total, 0)

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured net-pay adjustment (concept 50), adds it to the taxable base PGR1 and
    ''' marks it fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLECCION = mCONCEPTOS
            ' First nonzero of Cap1, Cap2 and Cap3 wins. If none is set, the previous Total is
            ' kept and still added to PGR1 below.
            If mCOLECCION("50").Cap1 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap1
            ElseIf mCOLECCION("50").Cap2 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap2
            ElseIf mCOLECCION("50").Cap3 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap3
            End If
            ' PGR1 accumulates here, so this must run before the tax methods that read PGR1, and
            ' running it twice adds the amount twice.
            mCONCEPTOS("PGR1").Total += mCOLECCION("50").Total

            mCOLECCION("50").Exento = 0
            mCOLECCION("50").Gravado = mCOLECCION("50").Total - mCOLECCION("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    'ENERO 2016 se modifico para TODAS las empresas
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the tax on concepts 31, 31C, 04A and 28 when each is flagged with Reglamento
        ' 86, and writes their sum to 51B.
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim ingresomensualstd As Double
        Dim isp As Double
        Dim t As Double
        Dim dias As Integer
        Dim isp_ptu, isp_pnd, isp_ftg, isp_pxp As Double
        Dim ing_ptu, ing_pnd, ing_ftg, ing_pxp As Double
        Dim isp_ptu2, isp_pnd2, isp_ftg2, isp_pxp2 As Double
        Dim ing_ptu2, ing_pnd2, ing_ftg2, ing_pxp2 As Double
        Dim imp_ptu, imp_pnd, imp_ftg, imp_pxp As Double
        Dim isra As New CLS_IMPUESTOS
        Dim isrm As New CLS_IMPUESTOS
        Dim isrm2 As New CLS_IMPUESTOS
        Dim ing_ptu3, isp_ptu3 As Double

        Try
            mCOLECCION = mCONCEPTOS

            ' The monthly base is the daily wage times the days in the period's starting month,
            ' such as 31 for a period starting in January.
            dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ingresomensualstd = mTRABAJADOR.SueldoDiario * dias
            'Calculamos el isr del trabajador normal
            isra.CalculoReglamento113_(ingresomensualstd)
            ' Every flagged concept follows the same steps. Its amount is spread to a monthly
            ' share (amount / 365 * 30.4) and added to the base, and the tax is recomputed. The
            ' extra tax divided by that share gives a rate, which is applied to the full amount.
            ' For example, 3650 gives a share of 304; if the tax rises by 30.4, the rate is 0.1
            ' and the tax is 365.
            If mCOLECCION("31").Reglamento = 86 Then
                'se cambio en enero 2015
                'para calcular la PTU se toman en cuenta los conceptos 31,31C,28 y 04A
                ing_ptu = mCOLECCION("31").Total - mCOLECCION("EX31").Total

                ing_ptu3 = (ing_ptu / 365) * 30.4

                '### isrm = base mensual + iota promedio
                '###  Se esta agregando un promedio del ingreso da la PTU y se vuelve a calcular el impuesto, para ver de cuanto es el isr que corresponde
                ing_ptu2 = ingresomensualstd + ing_ptu3
                ' isrm is reused by all four blocks, but each block reads ISPT right after its own
                ' recalculation, so no earlier result leaks into the next.
                isrm.CalculoReglamento113_(ing_ptu2)
                t = isrm.ISPT - isra.ISPT

                ' A zero share would divide by zero, so the tax for that concept is simply 0.
                If ing_ptu3 <> 0 Then
                    isp_ptu = t / ing_ptu3
                    imp_ptu = ing_ptu * isp_ptu
                Else
                    imp_ptu = 0
                End If
            Else
                imp_ptu = 0
            End If

            If mCOLECCION("31C").Reglamento = 86 Then
                ing_pnd = mCOLECCION("31C").Total

                ing_ptu3 = (ing_pnd / 365) * 30.4

                '### isrm = base mensual + iota promedio
                '###  Se esta agregando un promedio del ingreso da la PTU y se vuelve a calcular el impuesto, para ver de cuanto es el isr que corresponde
                ing_ptu2 = ingresomensualstd + ing_ptu3
                isrm.CalculoReglamento113_(ing_ptu2)
                t = isrm.ISPT - isra.ISPT

                If ing_ptu3 <> 0 Then
                    isp_pnd = t / ing_ptu3
                    imp_pnd = ing_pnd * isp_pnd
                Else
                    imp_pnd = 0
                End If
            Else
                imp_pnd = 0
            End If

            If mCOLECCION("04A").Reglamento = 86 Then
                ing_ftg = mCOLECCION("04A").Total

                ing_ptu3 = (ing_ftg / 365) * 30.4

                '### isrm = base mensual + iota promedio
                '###  Se esta agregando un promedio del ingreso da la PTU y se vuelve a calcular el impuesto, para ver de cuanto es el isr que corresponde
                ing_ptu2 = ingresomensualstd + ing_ptu3
                isrm.CalculoReglamento113_(ing_ptu2)
                t = isrm.ISPT - isra.ISPT

                If ing_ptu3 <> 0 Then
                    isp_ftg = t / ing_ptu3
                    imp_ftg = ing_ftg * isp_ftg
                Else
                    imp_ftg = 0
                End If
            Else
                imp_ftg = 0
            End If

            If mCOLECCION("28").Reglamento = 86 Then
                ing_pxp = mCOLECCION("28").Total

                ing_ptu3 = (ing_pxp / 365) * 30.4

                '### isrm = base mensual + iota promedio
                '###  Se esta agregando un promedio del ingreso da la PTU y se vuelve a calcular el impuesto, para ver de cuanto es el isr que corresponde
                ing_ptu2 = ingresomensualstd + ing_ptu3
                isrm.CalculoReglamento113_(ing_ptu2)
                t = isrm.ISPT - isra.ISPT

                If ing_ptu3 <> 0 Then
                    isp_pxp = t / ing_ptu3
                    imp_pxp = ing_pxp * isp_pxp
                Else
                    imp_pxp = 0
                End If
            Else
                imp_pxp = 0
            End If

            ' 51B is overwritten, not added to; unflagged concepts contribute 0.
            mCOLECCION("51B").Total = imp_ptu + imp_ftg + imp_pnd + imp_pxp

        Catch EX As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes period tax straight from the period's tax table using the PGR1 base, then splits
    ''' the net between tax owed (51) and credit due (51A). Captured values can replace either one.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim pagototal, isp, sub1, ISPEnd, CREDEnd As Double
        Dim pPERIODO As CLS_PERIODO

        Try
            mCOLECCION = mCONCEPTOS
            pPERIODO = mPERIODO
            pagototal = mCOLECCION("PGR1").Total
            ISPEnd = 0
            sub1 = 0

            ' A zero or negative base skips the table lookups, so tax and subsidy both stay 0.
            If pagototal > 0 Then
                ISPEnd = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, pagototal)
                sub1 = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, pagototal)
            End If

            mCOLECCION("IMP1").Total = ISPEnd
            mCOLECCION("CRED").Total = sub1

            isp = mCOLECCION("IMP1").Total - mCOLECCION("CRED").Total

            ' A net of exactly zero matches neither branch, so 51 and 51A keep whatever values
            ' they held before.
            If isp > 0 Then
                mCOLECCION("51").Total = isp
                mCOLECCION("51A").Total = 0
            ElseIf isp < 0 Then
                mCOLECCION("51").Total = 0
                mCOLECCION("51A").Total = isp
            End If

            ' A captured 51 clears 51A. If all three Cap values are zero, the table result stays
            ' in 51.
            If mCOLECCION("51").Capturado Then
                mCOLECCION("51A").Total = 0
                If mCOLECCION("51").Cap1 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                ElseIf mCOLECCION("51").Cap2 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap2
                ElseIf mCOLECCION("51").Cap3 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap3
                End If
            End If

            ' This check runs after the one for 51, so when both are captured, 51A wins and 51
            ' ends at 0.
            If mCOLECCION("51A").Capturado Then
                mCOLECCION("51").Total = 0
                If mCOLECCION("51A").Cap1 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                ElseIf mCOLECCION("51A").Cap2 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap2
                ElseIf mCOLECCION("51A").Cap3 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes monthly-projected income tax. It turns the period's taxable pay, plus any amounts
    ''' already accumulated in the month, into a monthly figure, applies the bracket tables, and
    ''' scales back to the days paid, minus tax and credit already counted this month.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
        Dim pagototal As Double
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS

        Dim pagototal_VIG, pagototal_FOM, pagototal_ACUM, TOTDIAS As Double
        Dim acumuladomensual, acumuladodias As Double

        Dim ISPact, cuota, ISPfinal, sub1 As Double

        Dim tbl_isr_OLD As DataTable
        Dim dias_mes As Double
        Dim LimiteInferior, CuotaFija, Excedente, CreditoAlSalario As Double
        Dim t_isr, t_credsal, t_tasabaja As CLS_TABLAS_IMPUESTOS
        Dim pPERIODO As CLS_PERIODO
        Dim RSULT As Double

        Dim isp As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc

        Try
            pTRABAJADOR = mTRABAJADOR
            mCOLECCION = mCONCEPTOS
            pPERIODO = mPERIODO
            mACUMULADOS = mANUALES

            ' Days paid this period, and below, days already accumulated in the month. These act
            ' as divisors and multipliers for the monthly projection.
            pagototal_VIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DPXP").Total
            pagototal_ACUM = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPXP").AcumuladoMensual

            ' In the month's first period, only this period counts. PGR1 5000 over 15 days
            ' projects to 5000 / 15 * 30.4166 ≈ 10138.87.
            If pPERIODO.IsMesInicio Then
                If pagototal_VIG > 0 Then
                    pagototal = (mCONCEPTOS("PGR1").Total / pagototal_VIG) * 30.4166
                Else
                    pagototal = 0
                End If
            Else
                ' Later periods combine current and accumulated taxable pay over all days; with no
                ' days at all, the projection is 0.
                pagototal = mCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual

                If pagototal_VIG + pagototal_ACUM <> 0 Then
                    pagototal = pagototal / (pagototal_VIG + pagototal_ACUM)
                    pagototal = pagototal * 30.4166
                Else
                    pagototal = 0
                End If

            End If

            ' A captured PGR1 replaces the base. The projection then divides by current days only,
            ' even after the first period of the month.
            If mCOLECCION("PGR1").Cap1 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap1
                pagototal = IIf(pagototal_VIG > 0, mCOLECCION("PGR1").Total / pagototal_VIG, 0)
                pagototal = pagototal * 30.4166
            ElseIf mCOLECCION("PGR1").Cap2 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap2
                pagototal = IIf(pagototal_VIG > 0, mCOLECCION("PGR1").Total / pagototal_VIG, 0)
                pagototal = pagototal * 30.4166
            ElseIf mCOLECCION("PGR1").Cap3 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap3
                pagototal = IIf(pagototal_VIG > 0, mCOLECCION("PGR1").Total / pagototal_VIG, 0)
                pagototal = pagototal * 30.4166
            End If


            ' Each table lookup returns the bracket that matches the projected monthly income.
            t_isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pagototal)
            t_credsal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pagototal)
            t_tasabaja = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pagototal)


            LimiteInferior = t_isr.LimiteInferior
            CuotaFija = t_isr.CuotaFija
            Excedente = t_isr.Excedente / 100
            ' Monthly tax is (income − lower limit) × excess rate% + fixed fee.
            cuota = (pagototal - LimiteInferior) * Excedente
            cuota = cuota + CuotaFija

            If pPERIODO.IsMesInicio Then
                ' Scales the monthly tax back to the days covered. Later periods subtract IMP1
                ' already counted this month. A monthly tax of 1000 over 30 total days with 400
                ' accumulated gives 1000 / 30.4166 * 30 − 400 ≈ 586.3.
                mCOLECCION("IMP1").Total = (cuota / 30.4166) * pagototal_VIG
            Else
                mCOLECCION("IMP1").Total = ((cuota / 30.4166) * (pagototal_VIG + pagototal_ACUM)) - mANUALES("IMP1").AcumuladoMensual
            End If

            ' The credit amount is the fixed fee of the table-115 bracket, scaled by days and
            ' reduced by accumulated CRED in the same way as the tax.
            CreditoAlSalario = t_tasabaja.CuotaFija

            If pPERIODO.IsMesInicio Then
                mCOLECCION("CRED").Total = (CreditoAlSalario / 30.4166) * pagototal_VIG
            Else
                mCOLECCION("CRED").Total = ((CreditoAlSalario / 30.4166) * (pagototal_VIG + pagototal_ACUM)) - mANUALES("CRED").AcumuladoMensual
            End If


            ' Any nonzero captured CRED value replaces the computed credit; unlike the checks for
            ' 51 and 51A, no Capturado check is made.
            If mCOLECCION("CRED").Cap1 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap1
            ElseIf mCOLECCION("CRED").Cap2 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap2
            ElseIf mCOLECCION("CRED").Cap3 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap3
            End If


            ISPact = mCOLECCION("IMP1").Total - mCOLECCION("CRED").Total


            ' A net of zero takes the Else branch, so both 51 and 51A end at 0.
            If ISPact > 0 Then
                mCOLECCION("51").Total = ISPact
                mCOLECCION("51A").Total = 0
            Else
                mCOLECCION("51").Total = 0
                mCOLECCION("51A").Total = ISPact
            End If

            If mCOLECCION("51").Capturado Then
                If mCOLECCION("51").Cap1 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                ElseIf mCOLECCION("51").Cap2 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap2
                ElseIf mCOLECCION("51").Cap3 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap3
                Else
                    ' Reaching here means all three Cap values are zero, so a captured 51 is
                    ' forced to 0 rather than keeping the computed tax. The same holds for 51A
                    ' below.
                    If mCOLECCION("51").Cap1 = 0 Then
                        mCOLECCION("51").Total = mCOLECCION("51").Cap1
                    End If
                End If
            End If


            If mCOLECCION("51A").Capturado Then
                If mCOLECCION("51A").Cap1 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                ElseIf mCOLECCION("51A").Cap2 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap2
                ElseIf mCOLECCION("51A").Cap3 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap3
                Else
                    If mCOLECCION("51A").Cap1 = 0 Then
                        mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B from concepts 30 and 21 when each is flagged with Reglamento 86, using a fixed
    ''' 30-day month. Special periods not also marked IsEspecial2 have their regular tax concepts
    ''' cleared.
    ''' </summary>
    Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim dias As Integer
        Dim ingresomensualstd As Double
        Dim isp As Double
        Dim t As Double
        Dim ing_isr, ing_iva, isp_isr, isp_iva As Double
        Dim imp_isr, imp_iva As Double
        Dim ing_isr2, ing_iva2 As Double
        Dim imp_init As New CLS_IMPUESTOS
        Dim imp_isr2 As New CLS_IMPUESTOS
        Dim imp_iva2 As New CLS_IMPUESTOS
        Dim ing_isr3, ing_iva3 As Double
        Try
            mCOLECCION = mCONCEPTOS
            dias = 30
            ingresomensualstd = mTRABAJADOR.SueldoDiario * dias

            'Calculamos el isr del trabajador normal
            imp_init.CalculoReglamento113_(ingresomensualstd)
            ' For concept 30, a captured 51B takes its Cap1 as the tax. Failing that, a captured
            ' 51D takes its Cap1, with negatives treated as 0. Otherwise the tax comes from the
            ' rate method over 30 days.
            If mCOLECCION("30").Reglamento = 86 Then
                If mCOLECCION("51B").Capturado Then
                    imp_isr = mCOLECCION("51B").Cap1
                ElseIf mCOLECCION("51D").Capturado Then
                    If mCOLECCION("51D").Cap1 < 0 Then
                        imp_isr = 0
                    Else
                        imp_isr = mCOLECCION("51D").Cap1
                    End If
                Else

                    ing_isr = mCOLECCION("30").Total - mCOLECCION("EX30").Total
                    ' The share is amount / 365 * 30. For 3650 that gives 300; if the tax rises by
                    ' 30, the rate is 0.1 and the tax on the full 3650 is 365.
                    ing_isr3 = (ing_isr / 365) * CInt(dias)
                    ing_isr2 = ingresomensualstd + ing_isr3
                    imp_isr2.CalculoReglamento113_(ing_isr2)
                    t = imp_isr2.ISPT - imp_init.ISPT
                    If ing_isr3 <> 0 Then
                        isp_isr = t / ing_isr3
                        imp_isr = ing_isr * isp_isr
                    Else
                        imp_isr = 0
                    End If
                End If

            Else
                imp_isr = 0
            End If

            ' Concept 21 has no capture overrides; it always uses the computed rate on its
            ' non-exempt part.
            If mCOLECCION("21").Reglamento = 86 Then
                ing_iva = mCOLECCION("21").Total - mCOLECCION("EX21").Total
                ing_iva3 = (ing_iva / 365) * CInt(dias)
                ing_iva2 = ingresomensualstd + ing_iva3
                imp_iva2.CalculoReglamento113_(ing_iva2)
                t = imp_iva2.ISPT - imp_init.ISPT

                If ing_iva3 <> 0 Then
                    isp_iva = t / ing_iva3
                    imp_iva = ing_iva * isp_iva
                Else
                    imp_iva = 0
                End If
            Else
                imp_iva = 0
            End If

            ' 51B is overwritten with the sum, replacing any value it held.
            mCOLECCION("51B").Total = imp_isr + imp_iva

            ' These zeros hold only if no tax method runs afterwards to recompute IMP1, CRED, 51
            ' and 51A.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOLECCION("51A").Total = 0
                mCOLECCION("51").Total = 0
                mCOLECCION("IMP1").Total = 0
                mCOLECCION("CRED").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the worker's effective monthly tax rate to the PGR3 total and stores the result in
    ''' 51C.
    ''' </summary>
    Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
        Dim dias As Integer
        Dim ingresomensualstd As Double
        Dim isp As Double = 0
        Dim t, ing As Double
        Dim imp As Double
        Dim isra As New CLS_IMPUESTOS
        Try
            mCOLECCION = mCONCEPTOS
            dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ingresomensualstd = mTRABAJADOR.SueldoDiario * dias
            'Calculamos el isr del trabajador normal
            isra.CalculoReglamento113_(ingresomensualstd)
            ' The effective rate is tax over base: a tax of 800 on a base of 8000 gives 0.1, so a
            ' PGR3 of 2000 yields 200.
            isp = isra.ISPT / ingresomensualstd
            ing = mCOLECCION("PGR3").Total
            imp = ing * isp
            mCOLECCION("51C").Total = imp
        Catch EX As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the annual tax adjustment (51D) from captured values only; when nothing is captured,
    ''' Total is untouched.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCONC As CLS_CONCEPTO
        Try
            oCONC = mCONCEPTOS("51D")
            If oCONC.Capturado Then
                ' A nonzero Cap3 sets the total to 0.01 whatever Cap1 holds. Otherwise Cap1 is
                ' used, with negatives clamped to 0.
                If oCONC.Cap3 = 0 Then
                    If oCONC.Cap1 < 0 Then
                        oCONC.Total = 0
                    Else
                        oCONC.Total = oCONC.Cap1
                    End If
                Else
                    oCONC.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero captured value into 51B. d_51x_REGLAMENTO_86_ overwrites 51B, so
    ''' which one runs last decides the final value.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECCION As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLLECCION = mCONCEPTOS
            If mCOLLECCION("51B").Cap1 <> 0 Then
                mCOLLECCION("51B").Total = mCOLLECCION("51B").Cap1
            ElseIf mCOLLECCION("51B").Cap2 <> 0 Then
                mCOLLECCION("51B").Total = mCOLLECCION("51B").Cap2
            ElseIf mCOLLECCION("51B").Cap3 <> 0 Then
                mCOLLECCION("51B").Total = mCOLLECCION("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the credit adjustment (51C) from a captured amount, or else from the worker's pending
    ''' balances, taking one instalment from each.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oSALDOS As CLS_SALDOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim resta As Double
        Dim restante As Double
        Try
            ' When captured, only Cap1 is read; if it is zero, the total is 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, Total stays as it was.
                If mSALDOS IsNot Nothing Then
                    ' Every balance is visited, but only those with concept key "51C" count toward
                    ' the total.
                    For Each oSALDOS In mSALDOS
                        If oSALDOS.ClaveConcepto = "51C" Then
                            resta = oSALDOS.Saldo - oSALDOS.Descuento
                            oCONCEPTO = mCONCEPTOS("51C")
                            ' Each balance pays its instalment while something would remain,
                            ' else the rest. For example, a balance of 300 with an instalment
                            ' of 200 takes 200 and leaves 100; a balance of 150 takes 150 and
                            ' leaves 0. This adds to whatever Total already holds, and with
                            ' several balances their remainders add up in Saldo.
                            oCONCEPTO.Total += IIf(resta > 0, oSALDOS.Descuento, oSALDOS.Saldo)
                            restante += IIf(resta > 0, resta, 0)
                            mCONCEPTOS("51C").Saldo = restante
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


#End Region


End Class
