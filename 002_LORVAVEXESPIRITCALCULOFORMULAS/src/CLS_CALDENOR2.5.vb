' Computes individual payroll concepts for one worker and period: food vouchers and their employer
' complement, disability subsidy, net-salary and housing-fund adjustments, captured adjustments,
' and several ways of working out income tax withholding. Each method reads and writes entries of
' a concepts collection keyed by code strings, using the Cap1–Cap3 captured values, the Capturado
' flag and the month-to-date accumulated values, and writes Total, Exento and Gravado back into
' the same collection. Voucher, net-salary and refund amounts are added into the PGR1 and PSGR
' taxable totals that d_51_ISPT_ reads, so those methods must run first for their amounts to reach
' the tax base. Rates and limits come from the global gPARAMS02. Every method catches its own
' exceptions and shows them in a message box, so values written before a failure stay in the
' collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO



    ''' <summary>
    ''' BONO ALIMENTARIO
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception raised here is caught and reported with the worker's key; concepts already
        ' written before the failure keep their new values.
        Try
            With Me

                Dim cPeriodo As CLS_PERIODO = mPERIODO
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The daily base is the UMA when the concept's AplicaUma text is "SI", otherwise
                ' the minimum wage; this base sets the per-period ceiling.
                Dim mUMA As Double = IIf(cConceptos("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A separate base drives the monthly exempt ceiling, chosen by the concept's
                ' Exento_UMA flag instead of the AplicaUma text.
                Dim mUMAExento As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The per-period ceiling is the daily base times the period days plus pending
                ' days; for example a base of 100 with 15 days and 1 pending day gives 1600.
                Dim mTopeVales As Double = (mUMA * (cPeriodo.Dias + cConceptos("DPEND").Total))
                ' The monthly exempt room is 30 days of the exempt base minus what EX49 already
                ' exempted this month; for example 100 × 30 = 3000 less 1200 already exempted
                ' leaves 1800.
                Dim mTopeMensual As Double = mUMAExento * 30
                mTopeMensual = mTopeMensual - cAcumulados("EX49").AcumuladoMensual

                ' Clamped so a month that already used up its exemption gives zero exempt room
                ' rather than a negative amount.
                mTopeMensual = IIf(mTopeMensual <= 0, 0, mTopeMensual)
                Dim mValesGravado As Double
                Dim mDias As Double
                Dim Vales As Double
                Dim mVales As Double
                ' When captured, Cap1 is taken as the full amount with no per-period ceiling; only
                ' the exempt part is limited by the monthly room.
                If cConceptos("45").Capturado Then
                    Vales = cConceptos("45").Cap1
                    If Vales > mTopeMensual Then
                        mVales = mTopeMensual
                    Else
                        mVales = Vales
                    End If
                Else
                    ' Days worked are effective, vacation, SEPD and pending days, reduced by
                    ' absences and increased by DIASO, because subtracting (DAUS − DIASO) equals
                    ' subtracting DAUS and adding DIASO; for example 16 days with 2 absences and 1
                    ' DIASO gives 15.
                    mDias = cConceptos("DVIG").Total + cConceptos("DVAC").Total + cConceptos("SEPD").Total + cConceptos("DPEND").Total
                    mDias -= cConceptos("DAUS").Total - cConceptos("DIASO").Total


                    ' A voucher value set on the worker takes precedence over the category
                    ' defaults from the global parameters.
                    If cTrabajador.Vales_Valor <> 0 Then
                        Dim mDiasMes As Integer

                        ' Vales_Mes 0 prorates over the calendar days of the month in which the
                        ' period starts; Vales_Mes 1 prorates over a fixed 30-day month.
                        If cTrabajador.Vales_Mes = 0 Then
                            mDiasMes = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
                        End If
                        If cTrabajador.Vales_Mes = 1 Then
                            mDiasMes = 30
                        End If
                        ' The monthly value is turned into a daily rate and multiplied by days
                        ' worked; for example 3000 over a 31-day month for 15 days gives 1451.61.
                        Vales = (cTrabajador.Vales_Valor / mDiasMes) * mDias
                    Else

                        Dim mValor As Double
                        Dim mDiasMes As Integer

                        ' Category "S" uses the ValesDespensaSc value prorated over calendar days;
                        ' every other category uses ValesDespensaCc over 30 days.
                        If cTrabajador.CategoriaFactor.Trim = "S" Then
                            mValor = gPARAMS02.ValesDespensaSc
                            mDiasMes = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
                        Else
                            mValor = gPARAMS02.ValesDespensaCc
                            mDiasMes = 30
                        End If
                        Vales = (mValor / mDiasMes) * mDias
                    End If
                    ' The computed amount is first capped by the per-period ceiling, and then only
                    ' the part inside the monthly exempt room counts as exempt. For example,
                    ' 1451.61 stays under a 1600 ceiling, and with 1000 of room left, 1000 is
                    ' exempt and 451.61 is taxable.
                    If Vales > mTopeVales Then
                        Vales = mTopeVales
                    End If

                    If Vales > mTopeMensual Then
                        mVales = mTopeMensual
                    Else
                        mVales = Vales
                    End If

                End If

                ' When the amount is zero or negative, nothing is written, so the voucher concepts
                ' keep whatever values they already held.
                If Vales > 0 Then
                    ' Concept 45 holds the full amount and its exempt part. 49 and EX49 both
                    ' receive the exempt part, and EX49's month accumulation is what reduces the
                    ' exempt room in later periods.
                    cConceptos("45").Total = Vales
                    cConceptos("45").Exento = mVales
                    cConceptos("49").Total = mVales
                    cConceptos("EX49").Total = mVales

                    ' Only the taxable remainder is added to PSGR, which d_51_ISPT_ adds to the
                    ' tax base; it is added to whatever PSGR already holds, not assigned.
                    cConceptos("PSGR").Total += cConceptos("45").Total - cConceptos("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PROVISION COSTO PATRONAL DE BONOALIMENTACION CALCULADO
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With Me
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim cAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim cPeriodo As CLS_PERIODO = mPERIODO

                ' The total is reset first, so any combination that no branch below handles ends
                ' at zero instead of keeping an earlier value.
                cConceptos("45A").Total = 0
                cTrabajador.LoadKardexBasico()
                Dim mActual As Double
                Dim mAcumulado As Double
                Dim mTotal As Double
                Dim mDiasMes As Double
                ' The calendar days of the month in which the period starts are the divisor for
                ' captured amounts of workers outside category "C".
                mDiasMes = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
                ' Days for this period: effective, vacation, SEPD and pending days, minus
                ' absences, plus DIASO days.
                mActual = cConceptos("DVIG").Total + cConceptos("DVAC").Total + cConceptos("SEPD").Total + cConceptos("DPEND").Total
                mActual = mActual - cConceptos("DAUS").Total
                mActual = mActual + cConceptos("DIASO").Total

                mAcumulado = cAcumulados("DVIG").AcumuladoMensual + cAcumulados("DVAC").AcumuladoMensual + cAcumulados("SEPD").AcumuladoMensual + cAcumulados("DPEND").AcumuladoMensual
                mAcumulado = mAcumulado - cAcumulados("DAUS").AcumuladoMensual
                mAcumulado = mAcumulado + cAcumulados("DIASO").AcumuladoMensual
                mTotal = mActual + mAcumulado


                Dim mUMA As Double = IIf(cConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The ceiling is the daily base times this period's days; it is applied only in
                ' the company "006" branch.
                Dim mTopeVales As Double = (mUMA * mActual)

                ' A captured Cap1 is treated as a monthly amount and prorated by this period's
                ' days. For example, 900 for 15 days gives 450 in category "C" (30-day month) and
                ' 435.48 for other categories in a 31-day month.
                If cConceptos("45A").Capturado = True Then 'Se Valida si se Captura
                    'Categoria
                    If cTrabajador.CategoriaFactor.Trim = "C" Then
                        cConceptos("45A").Total = (cConceptos("45A").Cap1 / 30) * mActual
                    Else
                        cConceptos("45A").Total = (cConceptos("45A").Cap1 / mDiasMes) * mActual
                    End If
                Else
                    'Clave Compania 
                    If cTrabajador.ClaveCompania.Trim = "006" Then
                        If cTrabajador.CategoriaFactor.Trim = "C" Then
                            mUMA = IIf(cConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            mTopeVales = (mUMA * mActual)
                            ' The amount is 10% of the daily salary per day, capped at the
                            ' ceiling; for example a salary of 500 for 15 days gives 750, which
                            ' stays under a 1500 ceiling.
                            cConceptos("45A").Total = cTrabajador.SueldoDiario * 0.1 * mActual
                            If cConceptos("45A").Total > mTopeVales Then
                                cConceptos("45A").Total = mTopeVales
                            End If
                        End If
                    End If
                End If
                ' The complement is fully taxable, but unlike concept 45 it is not added to PGR1
                ' or PSGR here.
                cConceptos("45A").Exento = 0
                cConceptos("45A").Gravado = cConceptos("45A").Total - cConceptos("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  SUBSIDIO POR INCAPACIDADES
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                ' A Subsidio_Incap parameter of zero turns the subsidy off, and the concept is
                ' left untouched.
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' The first non-zero capture wins: Cap1 is days paid at 40% of the daily
                    ' salary, Cap2 is days at the full salary, and Cap3 is a fixed amount. For
                    ' example, a salary of 500 with Cap1 = 3 gives 600. If all three are zero,
                    ' Total is not changed.
                    If cConceptos("46").Cap1 <> 0 Then

                        cConceptos("46").Total = (cTrabajador.SueldoDiario * 0.4) * cConceptos("46").Cap1
                    ElseIf cConceptos("46").Cap2 <> 0 Then

                        cConceptos("46").Total = cTrabajador.SueldoDiario * cConceptos("46").Cap2
                    ElseIf cConceptos("46").Cap3 <> 0 Then

                        cConceptos("46").Total = cConceptos("46").Cap3
                    End If

                    ' Parameter value 1 makes the whole subsidy taxable and value 2 makes it fully
                    ' exempt; any other non-zero value leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        cConceptos("46").Exento = 0
                        cConceptos("46").Gravado = cConceptos("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        cConceptos("46").Exento = cConceptos("46").Total
                        cConceptos("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  AJUSTE SUELDOS NETOS
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' The first non-zero capture among Cap1, Cap2 and Cap3 becomes the total; if all
                ' are zero, the existing total is kept.
                If cConceptos("50").Cap1 <> 0 Then
                    cConceptos("50").Total = cConceptos("50").Cap1
                ElseIf cConceptos("50").Cap2 <> 0 Then
                    cConceptos("50").Total = cConceptos("50").Cap2
                ElseIf cConceptos("50").Cap3 <> 0 Then
                    cConceptos("50").Total = cConceptos("50").Cap3
                End If
                ' The adjustment is added to PGR1, the taxable base read by the tax methods,
                ' whether it was just captured or kept from before; it is then recorded as fully
                ' taxable.
                cConceptos("PGR1").Total += cConceptos("50").Total
                cConceptos("50").Exento = 0
                cConceptos("50").Gravado = cConceptos("50").Total - cConceptos("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'RembolsoInfonavit

        Try
            With Me
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Same precedence as the net-salary adjustment: the first non-zero capture sets
                ' the total, otherwise the previous total stays.
                If cConceptos("56B").Cap1 <> 0 Then
                    cConceptos("56B").Total = cConceptos("56B").Cap1
                ElseIf cConceptos("56B").Cap2 <> 0 Then
                    cConceptos("56B").Total = cConceptos("56B").Cap2
                ElseIf cConceptos("56B").Cap3 <> 0 Then
                    cConceptos("56B").Total = cConceptos("56B").Cap3
                End If

                ' The refund is added to the PGR1 taxable base and recorded with no exempt part.
                cConceptos("PGR1").Total += cConceptos("56B").Total
                cConceptos("56B").Exento = 0
                cConceptos("56B").Gravado = cConceptos("56B").Total - cConceptos("56B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Total is replaced by Cap1 only when the concept is captured; otherwise it keeps
                ' its existing value.
                If cConceptos("890Z").Capturado Then
                    cConceptos("890Z").Total = cConceptos("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Same rule as 890Z: the captured Cap1 replaces Total, and an uncaptured concept
                ' is left as it is.
                If cConceptos("590Z").Capturado Then
                    cConceptos("590Z").Total = cConceptos("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Inicializamos un Objeto de Impuestos.
        Dim myImpuesto As New CLS_IMPUESTOS()
        Dim myImpuesto2 As New CLS_IMPUESTOS()
        Dim myImpuesto3 As New CLS_IMPUESTOS()
        Try
            With Me
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mDiasMes As Integer
                Dim mSalMensual As Double
                mDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is always the daily salary times 30, whatever the month's
                ' length.
                mSalMensual = mTRABAJADOR.SueldoDiario * 30
                Dim limInf As Double
                Dim cuotaFija As Double
                Dim excedente As Double
                Dim impuesto As Double

                Dim aguinaldo As Double
                Dim quincenaProyectada As Double

                Dim ImpQ As Double
                Dim ImpP As Double

                Dim ImpAguinaldo As Double
                Dim ImpPTU As Double
                Dim excedenteP As Double
                Dim SalMenCalc As Double

                ImpQ = 0
                SalMenCalc = 0
                'PROCESO 1 AGUINALDO
                myImpuesto.CalculoReglamento113SinSubsEmp_(mSalMensual)
                ' A captured 51B skips the whole calculation and takes Cap1 as its total.
                If cConceptos("51B").Capturado = True Then
                    cConceptos("51B").Total = cConceptos("51B").Cap1
                Else
                    'AGUINALDO
                    If cConceptos("08A").Reglamento = 86 Then
                        aguinaldo = cConceptos("08A").Total
                        ' The monthly share of a yearly payment is amount / 365 × 30.4; for
                        ' example 7300 gives 608.
                        quincenaProyectada = (aguinaldo / 365) * 30.4
                        excedenteP = mSalMensual + quincenaProyectada
                        myImpuesto2.CalculoReglamento113SinSubsEmp_(excedenteP)
                        ' The extra tax over the salary-only tax, divided by the monthly share,
                        ' gives an effective rate that is then applied to the whole payment. For
                        ' example, 60 of extra tax on 608 gives about 0.0987, and times 7300 that
                        ' is about 720.39.
                        ImpP = myImpuesto2.ISPT - myImpuesto.ISPT
                        ' A zero share would make the rate a division by zero, so that payment
                        ' contributes nothing instead.
                        If quincenaProyectada <> 0 Then
                            ImpAguinaldo = ImpP / quincenaProyectada
                            ' The 08A result is assigned to SalMenCalc, while the results for 31
                            ' and 31A are summed into ImpQ; both totals are added together at the
                            ' end.
                            SalMenCalc = aguinaldo * ImpAguinaldo
                        Else
                            SalMenCalc = 0
                        End If
                    Else
                        SalMenCalc = 0
                    End If

                    If cConceptos("31").Reglamento = 86 Then
                        ' For concept 31, only the part above its exempt amount EX31 is taxed.
                        aguinaldo = cConceptos("31").Total - cConceptos("EX31").Total
                        quincenaProyectada = (aguinaldo / 365) * 30.4
                        excedenteP = mSalMensual + quincenaProyectada
                        myImpuesto2.CalculoReglamento113SinSubsEmp_(excedenteP)
                        ImpP = myImpuesto2.ISPT - myImpuesto.ISPT
                        If quincenaProyectada <> 0 Then
                            ImpAguinaldo = ImpP / quincenaProyectada
                            ImpQ += aguinaldo * ImpAguinaldo
                        Else
                            ImpQ += 0
                        End If
                    Else
                        ImpQ += 0

                    End If

                    If cConceptos("31A").Reglamento = 86 Then
                        aguinaldo = cConceptos("31A").Total
                        quincenaProyectada = (aguinaldo / 365) * 30.4
                        excedenteP = mSalMensual + quincenaProyectada
                        myImpuesto2.CalculoReglamento113SinSubsEmp_(excedenteP)
                        ImpP = myImpuesto2.ISPT - myImpuesto.ISPT
                        If quincenaProyectada <> 0 Then
                            ImpAguinaldo = ImpP / quincenaProyectada
                            ImpQ += aguinaldo * ImpAguinaldo
                        Else
                            ImpQ += 0
                        End If
                    Else
                        ImpQ += 0
                    End If
                    cConceptos("51B").Total = ImpQ + SalMenCalc
                    ' The combined withholding is clamped so that it never goes below zero.
                    If cConceptos("51B").Total < 0 Then
                        cConceptos("51B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The whole calculation is done by the shared routine; because the method is
            ' Overridable, a derived class can replace it.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Totales
            Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim cAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-------------------------------------------------------------------------------------------------------
            'Dimension de Variables
            '-------------------------------------------------------------------------------------------------------
            Dim limInf As Double
            Dim cuotaFija As Double
            Dim excedente As Double
            Dim impuesto As Double
            Dim subsidio As Double
            Dim subsidioMensual As Double
            Dim isrMensual As Double
            Dim creditoEmpleoMensual As Double

            Dim tISRUnDia As Double
            Dim tEfectivo As Double
            Dim tActual As Double
            Dim tObteAcum As Double

            Dim contadorDiasMes As Integer
            Dim diasAcum As Double
            Dim diasTotales As Double
            Dim diasTotalesProyecta As Double

            Dim ISRQ As Double
            Dim ISRCreditoQ As Double
            Dim diferenciaQ As Double

            ' DiasProyecta from the parameters is the number of days in a projected month, used
            ' both to scale a partial month up and to prorate monthly amounts back down.
            tISRUnDia = gPARAMS02.DiasProyecta

            ' Days for this period include DIASC and exclude absences; the month-to-date days are
            ' added to form the projection divisor.
            diasTotales = cConceptos("DVIG").Total + cConceptos("SEPD").Total + cConceptos("DPEND").Total + cConceptos("DVAC").Total + cConceptos("DIASC").Total
            diasTotales = diasTotales - cConceptos("DAUS").Total
            diasAcum = cAcumulados("DVIG").AcumuladoMensual + cAcumulados("SEPD").AcumuladoMensual + cAcumulados("DPEND").AcumuladoMensual + cAcumulados("DVAC").AcumuladoMensual + cAcumulados("DIASC").AcumuladoMensual
            diasAcum = diasAcum - cAcumulados("DAUS").AcumuladoMensual
            diasTotalesProyecta = diasTotales + diasAcum

            ' Tax is computed only when there is taxable income this period (PGR1 plus PSGR);
            ' otherwise IMP1, SUBS and CRED are zeroed.
            If cConceptos("PGR1").Total + cConceptos("PSGR").Total > 0 Then
                If cPeriodo.IsMesFin = True Then

                    ' In the month's last period, the base is the actual month total of PGR1 and
                    ' PSGR, both accumulated and current, as long as this period has days.
                    tObteAcum = IIf(diasTotales > 0, cAcumulados("PGR1").AcumuladoMensual + cConceptos("PGR1").Total + cAcumulados("PSGR").AcumuladoMensual + cConceptos("PSGR").Total, 0)
                Else
                    ' Outside the month's last period the month's taxable income so far
                    ' (accumulated PGR1 and PSGR plus this period's) is divided by the month's
                    ' days so far and multiplied by DiasProyecta to get a monthly base. With no
                    ' days the base is 0.
                    tObteAcum = IIf(diasTotales > 0 And diasTotalesProyecta > 0, (cAcumulados("PGR1").AcumuladoMensual + cConceptos("PGR1").Total + cAcumulados("PSGR").AcumuladoMensual + cConceptos("PSGR").Total) / diasTotalesProyecta * tISRUnDia, 0)
                End If

                tActual = tObteAcum
                ' A captured PGR1 replaces both the taxable total and the tax base, skipping the
                ' projection; Cap1 takes precedence, then Cap2, then Cap3.
                If cConceptos("PGR1").Cap1 <> 0 Then
                    cConceptos("PGR1").Total = cConceptos("PGR1").Cap1
                    tActual = cConceptos("PGR1").Total
                ElseIf cConceptos("PGR1").Cap2 <> 0 Then
                    cConceptos("PGR1").Total = cConceptos("PGR1").Cap2
                    tActual = cConceptos("PGR1").Total
                ElseIf cConceptos("PGR1").Cap3 <> 0 Then
                    cConceptos("PGR1").Total = cConceptos("PGR1").Cap3
                    tActual = cConceptos("PGR1").Total
                End If
                Dim tImpuestoTablas As CLS_TABLAS_IMPUESTOS
                Dim tImpuestoTablas2 As CLS_TABLAS_IMPUESTOS
                Dim tImpuestoTablas3 As CLS_TABLAS_IMPUESTOS
                ' The bracket for the base is looked up in table 113 for the tax, and in table 115
                ' for the employment credit.
                tImpuestoTablas = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tActual)
                tImpuestoTablas2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tActual)
                tImpuestoTablas3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tActual)
                limInf = tImpuestoTablas.LimiteInferior
                cuotaFija = tImpuestoTablas.CuotaFija
                excedente = tImpuestoTablas.Excedente / 100
                ' Excedente is stored as a percentage, so it is divided by 100. For example, with
                ' a lower limit of 10000, a rate of 20 and a fixed fee of 1000, a base of 15200
                ' gives 5200 × 0.20 + 1000 = 2040.
                impuesto = (tActual - limInf) * excedente + cuotaFija

                ' In the last period, the month's tax is reduced by what IMP1 already withheld
                ' this month. In other periods, the projected monthly tax is scaled to this
                ' period's days; for example 2040 / 30.4 × 15 = 1006.58.
                If cPeriodo.IsMesFin = True Then
                    impuesto = impuesto - cAcumulados("IMP1").AcumuladoMensual
                Else
                    impuesto = impuesto / tISRUnDia * diasTotales
                End If
                cConceptos("IMP1").Total = impuesto
                ' A captured IMP1 replaces the computed tax.
                If cConceptos("IMP1").Capturado Then
                    cConceptos("IMP1").Total = cConceptos("IMP1").Cap1
                End If

                cConceptos("SUBS").Total = 0
                ' The credit comes from table 115's fixed amount. In the last period, the credit
                ' already granted this month is subtracted and the rest is scaled by days over the
                ' period's days; otherwise the credit is prorated over DiasProyecta like the tax.
                creditoEmpleoMensual = tImpuestoTablas3.CuotaFija
                If cPeriodo.IsMesFin Then
                    creditoEmpleoMensual = creditoEmpleoMensual - cAcumulados("CRED").AcumuladoMensual
                    creditoEmpleoMensual = creditoEmpleoMensual / cPeriodo.Dias * diasTotales
                Else
                    creditoEmpleoMensual = (creditoEmpleoMensual / tISRUnDia) * diasTotales
                End If
                cConceptos("CRED").Total = creditoEmpleoMensual
                If cConceptos("CRED").Capturado Then
                    cConceptos("CRED").Total = cConceptos("CRED").Cap1
                End If
            Else
                cConceptos("IMP1").Total = 0
                cConceptos("SUBS").Total = 0
                cConceptos("CRED").Total = 0
            End If
            ' A positive net of tax minus credit becomes withholding 51, and a negative net goes
            ' to 51A as a negative amount. An exact zero leaves both concepts with their earlier
            ' values.
            ISRQ = cConceptos("IMP1").Total - cConceptos("CRED").Total
            If ISRQ > 0 Then
                cConceptos("51").Total = ISRQ
                cConceptos("51A").Total = 0
            ElseIf ISRQ < 0 Then
                cConceptos("51").Total = 0
                cConceptos("51A").Total = ISRQ
            End If
            ''Isr al final del mes pueden haber beneficios entre periodos.
            If cPeriodo.IsMesFin = True And cConceptos("PERC").Total > 0 Then
                Dim diasMes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
                Dim diasABuscar As Double = 0
                diasABuscar = diasABuscar + cConceptos("DVIG").Total + cConceptos("SEPD").Total + cConceptos("DPEND").Total + cConceptos("DVAC").Total
                ' Days for the month are current plus accumulated effective, SEPD, pending and
                ' vacation days, minus absences and the absolute value of incapacity days, without
                ' DIASC. For example, 30 days with 1 absence and −2 incapacity days gives 27.
                diasABuscar = diasABuscar - (cConceptos("DAUS").Total + IIf(cConceptos("DINCAP").Total < 0, cConceptos("DINCAP").Total * -1, cConceptos("DINCAP").Total))
                diasABuscar = diasABuscar + cAcumulados("DVIG").AcumuladoMensual + cAcumulados("SEPD").AcumuladoMensual + cAcumulados("DPEND").AcumuladoMensual + cAcumulados("DVAC").AcumuladoMensual
                diasABuscar = diasABuscar - (cAcumulados("DAUS").AcumuladoMensual + IIf(cAcumulados("DINCAP").AcumuladoMensual < 0, cAcumulados("DINCAP").AcumuladoMensual * -1, cAcumulados("DINCAP").AcumuladoMensual))


                'El isr Mas credito a favor del trabajador se coloca como una percepcion EDICION 310010
                If cTrabajador.Aplica_Dev_ISR = True And cConceptos("IMP1").Total < 0 Then
                    cConceptos("800").Total = cConceptos("IMP1").Total * -1
                    cConceptos("51").Total = 0
                    cConceptos("51A").Total = cConceptos("CRED").Total / diasMes * diasABuscar * -1
                    If cConceptos("PERC").Total <= 0 Then
                        cConceptos("IMP1").Total = 0
                        cConceptos("CRED").Total = 0
                        cConceptos("800").Total = 0
                    End If
                ElseIf cTrabajador.Aplica_Dev_ISR = False And cConceptos("IMP1").Total < 0 Then
                    cConceptos("IMP1").Total = 0
                    cConceptos("CRED").Total = 0
                    cConceptos("51").Total = 0
                    cConceptos("51A").Total = 0
                End If
            End If

            ''/Se aade este if para controlar la cx manual de 051 y 051A
            If cConceptos("51").Capturado = True Then
                cConceptos("51").Total = cConceptos("51").Cap1
                cConceptos("51A").Total = 0
            End If

            If cConceptos("51A").Capturado = True Then
                cConceptos("51").Total = 0
                cConceptos("51A").Total = cConceptos("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                'Totales
                Dim cConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cPeriodo As CLS_PERIODO = mPERIODO
                Dim cAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim limInf As Double
                Dim cuotaFija As Double
                Dim excedente As Double
                Dim impuesto As Double
                Dim creditoEmpleoMensual As Double
                Dim tImpuestoTablas As CLS_TABLAS_IMPUESTOS
                ''Para calcular meses Faltantes es decir son los meses despues del periodo en curso por forza son proyecciones.
                Dim secuenciaFaltante As Integer = cPeriodo.SecuenciasMes - cPeriodo.SecuenciaActual + 1
                If secuenciaFaltante <= 0 Then
                    secuenciaFaltante = 1
                End If


                Dim gravadoProyectado As Double
                ' Without a capture, the monthly base is this period's PGR1 repeated for every
                ' remaining sequence plus what has accumulated; for example 5000 × 3 + 5000 =
                ' 20000.
                If cConceptos("PGR1").Capturado = True Then
                    cConceptos("PGR1").Total = cConceptos("PGR1").Cap1
                    gravadoProyectado = cConceptos("PGR1").Total
                Else
                    gravadoProyectado = (cConceptos("PGR1").Total * secuenciaFaltante) + cAcumulados("PGR1").AcumuladoMensual
                End If

                ' Only the current PGR1 total decides whether tax is computed; PSGR is not part of
                ' this projection.
                If cConceptos("PGR1").Total > 0 Then
                    Dim tImpuestoTablas2 As CLS_TABLAS_IMPUESTOS
                    Dim tImpuestoTablas3 As CLS_TABLAS_IMPUESTOS
                    tImpuestoTablas = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(gravadoProyectado)
                    tImpuestoTablas2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(gravadoProyectado)
                    tImpuestoTablas3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(gravadoProyectado)

                    If cConceptos("IMP1").Capturado Then
                        cConceptos("IMP1").Total = cConceptos("IMP1").Cap1
                    Else
                        limInf = tImpuestoTablas.LimiteInferior
                        cuotaFija = tImpuestoTablas.CuotaFija
                        excedente = tImpuestoTablas.Excedente / 100

                        impuesto = (gravadoProyectado - limInf) * excedente + cuotaFija
                        ' The monthly tax, less what IMP1 already withheld this month, is the
                        ' amount still to be withheld.
                        cConceptos("IMP1").Total = impuesto - cAcumulados("IMP1").AcumuladoMensual
                    End If

                    If cConceptos("CRED").Capturado Then
                        cConceptos("CRED").Total = cConceptos("CRED").Cap1
                    Else
                        'Subsidio movido al procedimiento principal de subsidio al empleo edicion 310010
                        creditoEmpleoMensual = tImpuestoTablas3.CuotaFija
                        ' Likewise, the monthly credit less the credit already granted this month
                        ' is what remains to be given.
                        cConceptos("CRED").Total = creditoEmpleoMensual - cAcumulados("CRED").AcumuladoMensual
                    End If
                    ' The remaining tax and credit, including captured values, are spread evenly
                    ' over the remaining sequences; for example 2000 left over 3 sequences gives
                    ' 666.67 now.
                    cConceptos("IMP1").Total = cConceptos("IMP1").Total / secuenciaFaltante
                    cConceptos("CRED").Total = cConceptos("CRED").Total / secuenciaFaltante
                Else
                    cConceptos("IMP1").Total = 0
                    cConceptos("CRED").Total = 0
                    cConceptos("SUBS").Total = 0

                End If

                Dim diferenciaQ As Double

                'EL isr se calcula con base al credito al empleo

                'Tomando solo el ISR en el caso de que exista reserva por cambio a subsidio mensual el siguiente mes de edicion exitosa edicion 310010
                diferenciaQ = cConceptos("IMP1").Total - cConceptos("CRED").Total
                If diferenciaQ > 0 Then
                    cConceptos("51").Total = diferenciaQ
                    cConceptos("51A").Total = 0
                ElseIf diferenciaQ < 0 Then
                    cConceptos("51").Total = 0
                    cConceptos("51A").Total = diferenciaQ
                End If
                'Colocados para sobre escribir la cantidad a pagar 1721 proyecta nomin...
                If cConceptos("51").Capturado = True Then
                    If cConceptos("51").Cap1 <> 0 Then
                        cConceptos("51").Total = cConceptos("51").Cap1
                    ElseIf cConceptos("51").Cap2 <> 0 Then
                        cConceptos("51").Total = cConceptos("51").Cap2
                    ElseIf cConceptos("51").Cap3 <> 0 Then
                        cConceptos("51").Total = cConceptos("51").Cap3
                    End If
                    cConceptos("51A").Total = 0
                End If

                ' 51A is checked after 51, so when both are captured 51A wins and 51 ends at zero.
                If cConceptos("51A").Capturado = True Then
                    If cConceptos("51A").Cap1 <> 0 Then
                        cConceptos("51A").Total = cConceptos("51A").Cap1
                    ElseIf cConceptos("51A").Cap2 <> 0 Then
                        cConceptos("51A").Total = cConceptos("51A").Cap2
                    ElseIf cConceptos("51A").Cap3 <> 0 Then
                        cConceptos("51A").Total = cConceptos("51A").Cap3
                    End If
                    cConceptos("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            ' The whole calculation, including the Operacion text, is passed to the shared
            ' mixed-method routine; Overridable lets a derived class replace it.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


End Class
