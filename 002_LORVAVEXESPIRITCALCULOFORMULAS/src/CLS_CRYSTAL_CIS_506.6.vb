' Computes payroll concept amounts for one worker and one period. Each formula reads captured
' inputs (Capturado, Cap1 to Cap3) and day counts from a keyed concept collection, and writes
' Total, Exento and Gravado back into that same collection instead of returning a value.
' Month-to-date values come from the second collection's AcumuladoMensual, and global parameters
' come from gPARAMS02. Several formulas add their amounts into the running PGR1 or PSGR concepts,
' and the ISR formulas read those totals, so the ISR formulas must run after the formulas that
' feed them. Each formula catches its own errors and shows them in a message box, so a failure
' leaves partial values and processing continues.
Partial Public Class CLS_CRYSTAL_CIS_506
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Computes concept 45 from either a captured Cap1 amount or a day-prorated parameter for
    ''' category "S" workers. The exempt part is capped at a 30-day base less the EX49 amount
    ''' already accumulated this month. The exempt part is copied to 49 and EX49, and the taxable
    ''' rest is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim PER As CLS_PERIODO
        Dim TRAB As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Dias_Del_Mes As Integer
        Dim Salario_Minimo As Double, UMA As Double
        Dim Base_valor_15_sal_min As Double, Base_valor_30_sal_min As Double, BaseValesDespensa As Double
        Dim AsisTotal As Double, AsisTotalAcumulados As Double
        Dim Sc_Minimo As Double
        Dim TotalPagos As Double

        Dim Exento_Del_Mes As Double

        Try
            PER = mPERIODO
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' MANUALES is not a local variable; each formula that receives mANUALES overwrites it
            ' before reading accumulated values.
            MANUALES = mANUALES
            ' CALCULAR VALES DE DESPENSA
            AsisTotal = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            ' Days counted are DVIG+DVAC+SEPD+DPEND less the net of DAUS over DIASO. For example,
            ' 15 days with DAUS 2 and DIASO 1 gives 15 - (2 - 1) = 14.
            AsisTotal = AsisTotal - (CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total)
            ' A worker hired inside the period is counted from the hire date to the period end
            ' inclusive, and this replaces the sum above. A hire on the 10th with the period
            ' ending on the 15th gives DateDiff 5 + 1 = 6 days.
            If TRAB.FechaIngreso >= PER.FechaInicial And TRAB.FechaIngreso <= PER.FechaFinal Then
                AsisTotal = DateDiff(DateInterval.Day, TRAB.FechaIngreso, PER.FechaFinal) + 1
            End If

            ' The same day formula is applied to the month-to-date accumulated values of the same
            ' concepts.
            AsisTotalAcumulados = MANUALES("DVIG").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DPEND").AcumuladoMensual
            AsisTotalAcumulados = AsisTotalAcumulados - (MANUALES("DAUS").AcumuladoMensual - MANUALES("DIASO").AcumuladoMensual)
            TotalPagos = AsisTotal + AsisTotalAcumulados
            ' The divisor for prorating is the calendar length of the month in which the period
            ' starts.
            Dias_Del_Mes = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            ' February is always taken as 28 days, including leap years where DaysInMonth returns
            ' 29.
            If Month(PER.FechaInicial) = 2 Then
                Dias_Del_Mes = 28
            End If

            ' Salario_Minimo and UMA are chosen by different switches: the AplicaUma text must
            ' equal "SI", while Exento_UMA is a flag. The two can therefore come from different
            ' parameters.
            Salario_Minimo = IIf(CONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMA = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' The 15-day cap grows by the DPEND days. With a daily value of 100 and DPEND 2, the
            ' cap is 100 * 17 = 1700.
            Base_valor_15_sal_min = Salario_Minimo * (15 + CONCEPTOS("DPEND").Total)
            Base_valor_30_sal_min = UMA * 30
            ' The exempt room left this month is 30 days less the EX49 already accumulated,
            ' floored at zero. For example, 3000 - 2500 leaves 500, and 3000 - 3200 gives 0.
            Base_valor_30_sal_min -= MANUALES("EX49").AcumuladoMensual
            Base_valor_30_sal_min = IIf(Base_valor_30_sal_min <= 0, 0, Base_valor_30_sal_min)

            BaseValesDespensa = 0
            'VALES DE DESPENSA
            If CONCEPTOS("45").Capturado Then
                If CONCEPTOS("45").Cap1 <> 0 Then
                    BaseValesDespensa = CONCEPTOS("45").Cap1
                Else
                    BaseValesDespensa = 0
                End If
                If BaseValesDespensa > Base_valor_30_sal_min Then
                    Exento_Del_Mes = Base_valor_30_sal_min
                Else
                    Exento_Del_Mes = BaseValesDespensa
                End If
            Else
                ' Only category "S" gets an uncaptured amount: ValesDespensaSc / days in month *
                ' days attended. For example, 3000 / 30 * 14 = 1400.
                If TRAB.CategoriaFactor.Trim() = "S" Then
                    Sc_Minimo = gPARAMS02.ValesDespensaSc
                    BaseValesDespensa = (Sc_Minimo / Dias_Del_Mes) * AsisTotal
                Else
                    BaseValesDespensa = 0
                End If
                ' The uncaptured amount is first capped at the 15-day base; the exempt part is
                ' then capped separately at the 30-day room.
                If BaseValesDespensa > Base_valor_15_sal_min Then
                    BaseValesDespensa = Base_valor_15_sal_min
                End If
                If BaseValesDespensa > Base_valor_30_sal_min Then
                    Exento_Del_Mes = Base_valor_30_sal_min
                Else
                    Exento_Del_Mes = BaseValesDespensa
                End If
            End If

            'Asigna Total y Exento
            If BaseValesDespensa > 0 Then
                ' These concepts are written only for a positive base, so a zero result leaves 45,
                ' 49, EX49 and PSGR as they came in.
                CONCEPTOS("45").Total = BaseValesDespensa
                CONCEPTOS("45").Exento = Exento_Del_Mes
                CONCEPTOS("49").Total = Exento_Del_Mes
                CONCEPTOS("EX49").Total = Exento_Del_Mes
                ' PSGR accumulates the taxable part (Total - Exento). Running this formula twice
                ' on the same collection would add it twice.
                CONCEPTOS("PSGR").Total += CONCEPTOS("45").Total - CONCEPTOS("45").Exento
            End If
        Catch ex As Exception
            ' The message includes the worker's Clave so the failing worker can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRAB.Clave.Trim & ") : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A as fully taxable. Sources are a captured Cap3 amount, or Cap1 prorated
    ''' by days for category "S". For category "C" in periods whose Categoria starts with M or Q, it
    ''' is 10% of SueldoDiario per day, capped at the daily base times days.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasAcumulados As Double
        Dim DiasMes As Double
        Dim DiasTotales As Double
        Dim Dias_Del_Mes As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim Salario_Minimo As Double
        Dim BaseMaximoValor As Double


        Try
            CONCEPTOS = mCONCEPTOS
            TRAB = mTRABAJADOR
            MANUALES = mANUALES
            PER = mPERIODO
            ' Starts from zero, so any path that assigns nothing, such as a captured concept with
            ' Cap3 0 for a non-"S" worker, ends with a total of 0.
            CONCEPTOS("45A").Total = 0
            TRAB.LoadKardexBasico()
            ' Unlike p_45, this uses the real month length, so leap-year February counts 29 days.
            Dias_Del_Mes = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            ' Same day count as p_45: the sum of the day concepts less DAUS plus DIASO.
            DiasMes = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasMes = DiasMes - CONCEPTOS("DAUS").Total
            DiasMes = DiasMes + CONCEPTOS("DIASO").Total
            DiasAcumulados = MANUALES("DVIG").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DPEND").AcumuladoMensual
            DiasAcumulados = DiasAcumulados - MANUALES("DAUS").AcumuladoMensual
            DiasAcumulados = DiasAcumulados + MANUALES("DIASO").AcumuladoMensual
            DiasTotales = DiasMes + DiasAcumulados
            Salario_Minimo = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The cap is rounded to whole units here. The category "C" branch recomputes it
            ' without rounding.
            BaseMaximoValor = Salario_Minimo * DiasMes
            BaseMaximoValor = Math.Round(BaseMaximoValor, 0)

            If CONCEPTOS("45A").Capturado Then
                If CONCEPTOS("45A").Cap3 <> 0 Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap3
                Else
                    If TRAB.CategoriaFactor.Trim = "S" Then
                        ' The captured monthly Cap1 is prorated by days. For example, Cap1 600 /
                        ' 30 * 15 = 300.
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / Dias_Del_Mes * DiasMes
                    End If
                End If
            Else
                ' Mid(..., 1, 1) takes the first character of the period category, so only
                ' categories starting with M or Q qualify.
                If TRAB.CategoriaFactor.Trim = "C" And (Mid(PER.Categoria, 1, 1) = "M" Or Mid(PER.Categoria, 1, 1) = "Q") Then
                    'SE CALCULA NORMAL
                    Salario_Minimo = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    BaseMaximoValor = Salario_Minimo * DiasMes
                    'calculando 10%
                    CONCEPTOS("45A").Total = (TRAB.SueldoDiario * 0.1) * DiasMes
                    If CONCEPTOS("45A").Total > BaseMaximoValor Then
                        CONCEPTOS("45A").Total = BaseMaximoValor
                    End If
                End If
            End If


            ' No exemption is applied, so Gravado always equals Total.
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46 only when gPARAMS02.Subsidio_Incap is nonzero; otherwise the concept is
    ''' left untouched. The first nonzero capture wins: Cap1 days are paid at 40% of SueldoDiario
    ''' (400 * 0.4 * 3 = 480), Cap2 days are paid at the full daily wage, and Cap3 is a fixed
    ''' amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try

            CONCEPTOS = mCONCEPTOS
            TRAB = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If CONCEPTOS("46").Cap1 <> 0 Then
                    CONCEPTOS("46").Total = TRAB.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
                ElseIf CONCEPTOS("46").Cap2 <> 0 Then
                    CONCEPTOS("46").Total = TRAB.SueldoDiario * CONCEPTOS("46").Cap2
                ElseIf CONCEPTOS("46").Cap3 <> 0 Then
                    CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                End If
                ' A parameter value of 1 makes the whole amount taxable and 2 makes it exempt. Any
                ' other nonzero value sets Total but leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    CONCEPTOS("46").Exento = 0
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

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the concept 50 total. If all three are
    ''' zero, the incoming Total is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("50").Cap1 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If

            ' PGR1 is a running sum that the ISR formulas read, so this must run before them and
            ' only once per calculation.
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total

            CONCEPTOS("50").Exento = 0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 50, applied to 56B. The amount is added to PGR1
    ''' and left fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("56B").Cap1 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            ElseIf CONCEPTOS("56B").Cap2 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap2
            ElseIf CONCEPTOS("56B").Cap3 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("56B").Total
            CONCEPTOS("56B").Exento = 0
            CONCEPTOS("56B").Gravado = CONCEPTOS("56B").Total - CONCEPTOS("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into 890Z; an uncaptured concept keeps whatever Total it already has.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("890Z").Capturado Then
                CONCEPTOS("890Z").Total = CONCEPTOS("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into 590Z; an uncaptured concept keeps whatever Total it already has.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("590Z").Capturado Then
                CONCEPTOS("590Z").Total = CONCEPTOS("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B as the extra tax attributable to 08A, 31 and 31A when their Reglamento is 86.
    ''' Each amount is converted to a monthly equivalent (amount / 365 * 30.4), and the tax on the
    ''' monthly wage plus that equivalent is compared with the tax on the wage alone. The increase
    ''' divided by the equivalent gives a rate that is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Base_valor_calculado As Double
        Dim Dias_Del_Mes As Integer
        Dim PtuBase As Double
        Dim diasExtra As Double
        Dim totalDiasCalculo As Double
        Dim ImpuestoExtra As Double
        Dim IncIMPSal As Double
        Dim impuestoPTUCon As Double
        Dim impuestoAguinaldoCon As Double

        Dim impuestoNomina As CLS_IMPUESTOS
        Dim impuestoAguinaldo As CLS_IMPUESTOS
        Dim impuestoPTU As CLS_IMPUESTOS
        'Iinicializa impuesto nuevo
        impuestoNomina = New CLS_IMPUESTOS
        impuestoAguinaldo = New CLS_IMPUESTOS
        impuestoPTU = New CLS_IMPUESTOS
        Try
            CONCEPTOS = mCONCEPTOS
            Dias_Del_Mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'Renta_Gravada 
            Base_valor_calculado = mTRABAJADOR.SueldoDiario * 30
            impuestoPTUCon = 0
            impuestoAguinaldoCon = 0

            ' The baseline tax on the wage alone is computed once and reused for all three
            ' comparisons.
            impuestoNomina.CalculoReglamento113SinSubsEmp_(Base_valor_calculado)

            ' A captured 51B overrides the whole calculation.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                'Si tiene aguinaldo
                If CONCEPTOS("08A").Reglamento = 86 Then
                    PtuBase = CONCEPTOS("08A").Total
                    ' Worked example: 3650 / 365 * 30.4 = 304. If ISPT rises by 30 between 9000
                    ' and 9304, the rate is 30 / 304 ≈ 0.0987, giving about 360.2 on 3650.
                    diasExtra = (PtuBase / 365) * 30.4
                    totalDiasCalculo = Base_valor_calculado + diasExtra

                    impuestoAguinaldo.CalculoReglamento113SinSubsEmp_(totalDiasCalculo)
                    ImpuestoExtra = impuestoAguinaldo.ISPT - impuestoNomina.ISPT
                    ' A zero amount would make the rate a division by zero, so that case
                    ' contributes nothing.
                    If diasExtra <> 0 Then
                        IncIMPSal = ImpuestoExtra / diasExtra
                        impuestoAguinaldoCon = PtuBase * IncIMPSal
                    Else
                        impuestoAguinaldoCon = 0
                    End If
                Else
                    impuestoAguinaldoCon = 0
                End If

                'Si tiene PTU
                If CONCEPTOS("31").Reglamento = 86 Then
                    ' For 31, only the part above its exempt EX31 is taxed.
                    PtuBase = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                    diasExtra = (PtuBase / 365) * 30.4
                    totalDiasCalculo = Base_valor_calculado + diasExtra

                    ' The same impuestoAguinaldo object is recalculated with the new total before
                    ' its ISPT is read, so each case compares against its own total.
                    impuestoAguinaldo.CalculoReglamento113SinSubsEmp_(totalDiasCalculo)

                    ImpuestoExtra = impuestoAguinaldo.ISPT - impuestoNomina.ISPT
                    If diasExtra <> 0 Then
                        IncIMPSal = ImpuestoExtra / diasExtra
                        impuestoPTUCon += PtuBase * IncIMPSal
                    Else
                        impuestoPTUCon += 0
                    End If
                Else
                    impuestoPTUCon += 0
                End If

                'Si tiene PTU
                If CONCEPTOS("31A").Reglamento = 86 Then
                    PtuBase = CONCEPTOS("31A").Total
                    diasExtra = (PtuBase / 365) * 30.4
                    totalDiasCalculo = Base_valor_calculado + diasExtra

                    impuestoAguinaldo.CalculoReglamento113SinSubsEmp_(totalDiasCalculo)

                    ImpuestoExtra = impuestoAguinaldo.ISPT - impuestoNomina.ISPT
                    If diasExtra <> 0 Then
                        IncIMPSal = ImpuestoExtra / diasExtra
                        impuestoPTUCon += PtuBase * IncIMPSal
                    Else
                        impuestoPTUCon += 0
                    End If
                Else
                    impuestoPTUCon += 0
                End If
                CONCEPTOS("51B").Total = impuestoPTUCon + impuestoAguinaldoCon
                ' A negative combined result is floored at zero.
                If CONCEPTOS("51B").Total < 0 Then
                    CONCEPTOS("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the table-based ISR to CalculaISRNominaSegunTabla and only adds the error message
    ''' box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes IMP1 and CRED from tables 113 and 115 on the month's PGR1+PSGR income. In the last
    ''' period of the month, it takes the full-month tax less what is already accumulated. Otherwise
    ''' it projects income to DiasProyecta days and scales the tax back to this period's days. The
    ''' net IMP1 - CRED is put into 51 when positive or into 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Dim Meses2 As Double, Meses2_Total As Double, Meses2_Acu As Double
        Dim DiasProyectar As Double
        '
        Dim PERCEPCIONES_ As Double
        '
        Dim Impuesto_113CuotaFija_13, Impuesto_113LimInferior_13, Impuesto_113PorExc_13 As Double
        Dim impuesto_del_mes As Double
        Dim cred_subsidio_del_mes As Double
        '
        Try
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PER = mPERIODO
            MANUALES = mANUALES
            DiasProyectar = gPARAMS02.DiasProyecta

            ' Days of this period: DVIG, SEPD, DPEND, DVAC and DIASC less DAUS. Added to the
            ' accumulated days, it is the divisor of the projection below.
            Meses2_Total = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
            Meses2_Total = Meses2_Total - CONCEPTOS("DAUS").Total
            Meses2_Acu = MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DPEND").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual + MANUALES("DIASC").AcumuladoMensual
            Meses2_Acu -= MANUALES("DAUS").AcumuladoMensual
            ' Meses2 is the month-to-date day count including this period; it is the projection
            ' divisor.
            Meses2 = Meses2_Total + Meses2_Acu

            ' With no positive taxable income, IMP1, SUBS and CRED are cleared.
            If CONCEPTOS("PGR1").Total + CONCEPTOS("PSGR").Total > 0 Then

                If PER.IsMesFin() Then
                    ' At month end the real monthly income is used. If this period has no days
                    ' (Meses2_Total ≤ 0), the base is 0 even at month end.
                    PERCEPCIONES_ = IIf(Meses2_Total > 0, MANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + MANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total, 0)
                Else
                    ' Example: (6000 accumulated + 6000 current) / 30 days * 30.4 = 12160
                    ' projected monthly income.
                    PERCEPCIONES_ = IIf(Meses2_Total > 0, (MANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + MANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total) / Meses2 * DiasProyectar, 0)
                End If

                'Si Tiene Capturado ISR con Capturado
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    PERCEPCIONES_ = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    PERCEPCIONES_ = CONCEPTOS("PGR1").Total

                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    PERCEPCIONES_ = CONCEPTOS("PGR1").Total
                End If


                Dim impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCIONES_)
                Dim impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCIONES_)
                Dim impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCIONES_)

                With impuesto113
                    Impuesto_113LimInferior_13 = .LimiteInferior
                    Impuesto_113CuotaFija_13 = .CuotaFija
                    ' Excedente is stored as a percentage, so a stored value of 10 becomes 0.10.
                    Impuesto_113PorExc_13 = .Excedente / 100
                End With


                'Calculando impuesto
                impuesto_del_mes = (PERCEPCIONES_ - Impuesto_113LimInferior_13) * Impuesto_113PorExc_13 + Impuesto_113CuotaFija_13
                If PER.IsMesFin() Then
                    impuesto_del_mes = impuesto_del_mes - MANUALES("IMP1").AcumuladoMensual
                Else
                    ' The projected monthly tax is scaled back to this period: 716 / 30.4 * 15 ≈
                    ' 353.3.
                    impuesto_del_mes = ((impuesto_del_mes / DiasProyectar) * Meses2_Total)
                End If

                CONCEPTOS("IMP1").Total = impuesto_del_mes
                ' A captured Cap1 replaces the computed IMP1 but not the income used for CRED.
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                End If
                CONCEPTOS("SUBS").Total = 0

                'Calculando credito al salario
                cred_subsidio_del_mes = impuesto115.CuotaFija

                If PER.IsMesFin() Then
                    ' At month end, the credit already accumulated is subtracted, and the
                    ' remainder is prorated by this period's days over PER.Dias().
                    cred_subsidio_del_mes = cred_subsidio_del_mes - MANUALES("CRED").AcumuladoMensual

                    cred_subsidio_del_mes = cred_subsidio_del_mes / PER.Dias() * Meses2_Total
                Else
                    cred_subsidio_del_mes = (cred_subsidio_del_mes / DiasProyectar) * Meses2_Total
                End If
                CONCEPTOS("CRED").Total = cred_subsidio_del_mes
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If


            'Obteniendo el impuesto a Nominas
            Dim diferencia As Double
            ' A difference of exactly zero writes neither 51 nor 51A, so both keep their incoming
            ' values.
            diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If diferencia > 0 Then
                CONCEPTOS("51").Total = diferencia
                CONCEPTOS("51A").Total = 0
            ElseIf diferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = diferencia
            End If

            ' Month-end adjustment for negative IMP1, applied only when PERC is positive.
            If PER.IsMesFin() And CONCEPTOS("PERC").Total > 0 Then
                Dim Dias_Mes As Integer

                Dias_Mes = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
                'Calculo del perido
                Dim DiasAcumulados As Double = 0
                DiasAcumulados += (CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total)
                ' DINCAP is subtracted as an absolute value, so a negative stored count still
                ' reduces the days. DIASC is not part of this count, unlike Meses2.
                DiasAcumulados -= (CONCEPTOS("DAUS").Total + IIf(CONCEPTOS("DINCAP").Total < 0, CONCEPTOS("DINCAP").Total * -1, CONCEPTOS("DINCAP").Total))

                DiasAcumulados += (MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DPEND").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual)
                DiasAcumulados -= (MANUALES("DAUS").AcumuladoMensual + IIf(MANUALES("DINCAP").AcumuladoMensual < 0, MANUALES("DINCAP").AcumuladoMensual * -1, MANUALES("DINCAP").AcumuladoMensual))

                ' With Aplica_Dev_ISR set, the negative tax becomes a positive 800 amount, and 51A
                ' is the credit prorated over the days worked. For example, 300 / 30 * 28 = 280
                ' gives 51A -280.
                If TRAB.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                    CONCEPTOS("800").Total = CONCEPTOS("IMP1").Total * -1
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = (CONCEPTOS("CRED").Total / Dias_Mes) * DiasAcumulados * -1
                    If CONCEPTOS("PERC").Total <= 0 Then
                        CONCEPTOS("IMP1").Total = 0
                        CONCEPTOS("CRED").Total = 0
                        CONCEPTOS("800").Total = 0
                    End If
                ElseIf Not TRAB.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                End If
            End If

            ' Captured values override the computed ones. 51A is checked last, so if both are
            ' captured, 51A wins and 51 is left at 0.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR by spreading the month's tax over the periods still left in the month. The
    ''' monthly income is the current PGR1 times the remaining periods plus what has accumulated,
    ''' and IMP1 and CRED net of prior accumulations are divided by the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Dim SecuenciasMensuales As Integer
        Dim Base_valor_total As Double
        Dim impuesto113CuotaFija As Double
        Dim impuesto113LimInferior As Double
        Dim impuesto113PorExc As Double
        Dim impuesto_del_mes As Double
        '
        Dim cred_subsidio_del_mes_mensual As Double
        '
        Dim diferencia As Double


        Try
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PER = mPERIODO
            MANUALES = mANUALES
            ' Remaining periods including this one. With 2 per month, the first period gives 2 and
            ' the second gives 1; the result is floored at 1 to avoid dividing by zero.
            SecuenciasMensuales = PER.SecuenciasMes - PER.SecuenciaActual + 1
            If SecuenciasMensuales <= 0 Then
                SecuenciasMensuales = 1
            End If

            ' A captured PGR1 is taken as the full monthly base with no projection.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                Base_valor_total = CONCEPTOS("PGR1").Total
            Else
                ' Example: 6000 * 2 + 0 = 12000 in the first period, and 6000 * 1 + 6000 = 12000
                ' in the second, so both periods use the same monthly base.
                Base_valor_total = (CONCEPTOS("PGR1").Total * SecuenciasMensuales) + MANUALES("PGR1").AcumuladoMensual
            End If

            ' Only PGR1 is tested and taxed here; PSGR from other formulas is not included.
            If CONCEPTOS("PGR1").Total > 0 Then
                Dim impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base_valor_total)
                Dim impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base_valor_total)
                Dim impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base_valor_total)
                'Calculando impuesto
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    With impuesto113
                        impuesto113LimInferior = .LimiteInferior
                        impuesto113CuotaFija = .CuotaFija
                        impuesto113PorExc = .Excedente / 100
                    End With
                    impuesto_del_mes = (Base_valor_total - impuesto113LimInferior) * impuesto113PorExc + impuesto113CuotaFija
                    ' The full-month tax less the IMP1 already withheld this month.
                    CONCEPTOS("IMP1").Total = impuesto_del_mes - MANUALES("IMP1").AcumuladoMensual
                End If
                'Calculando credito al salario
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    cred_subsidio_del_mes_mensual = impuesto115.CuotaFija
                    ' The full-month credit less the CRED already given this month.
                    CONCEPTOS("CRED").Total = cred_subsidio_del_mes_mensual - MANUALES("CRED").AcumuladoMensual
                End If
                '
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / SecuenciasMensuales
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / SecuenciasMensuales
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If
            'Obteniendo el impuesto a Nominas
            diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If diferencia > 0 Then
                CONCEPTOS("51").Total = diferencia
                CONCEPTOS("51A").Total = 0
            ElseIf diferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = diferencia
            End If

            ' A captured 51 takes the first nonzero of Cap1 to Cap3. If all are zero, the computed
            ' 51 stays, but 51A is still zeroed.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If
            '

            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If

                CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
    'Fomula Especial para este cliente
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

End Class
