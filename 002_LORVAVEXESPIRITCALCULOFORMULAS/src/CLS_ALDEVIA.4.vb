' Calculates a worker's per-period pay concepts (savings-fund settlements, food vouchers,
' disability subsidy, net adjustment) and the income-tax withholding and annual-payment tax
' derived from them. Each method receives the worker, the period and a string-keyed collection of
' concepts, and writes results in place into the concepts' Total, Exento, Gravado or Saldo rather
' than returning a value. A manual capture (Cap1, then Cap2, then Cap3, first nonzero wins)
' generally overrides the computed figure. The perception methods add to the shared running totals
' PGR1 and EXEN, which the withholding methods then read, so perceptions must be calculated before
' tax. Any exception is shown in a message box and swallowed, leaving the concepts as far as they
' were written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ALDEVIA

    Implements I_FORMULARIO

#Region "Fondo de Ahorro "
''' <summary>
''' Only acts when concept 44A is captured; the first nonzero of Cap1, Cap2, Cap3 becomes the Total,
''' or 0 if all three are zero. When not captured, the Total is left as it was.
''' </summary>
Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim CONCEPTO As CLS_CONCEPTO
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTO = mCONCEPTOS.Item("44A")
        ' Same capture precedence as 44A. When nothing is captured, the settlement is computed
        ' from concept 54's annual accumulation instead.
        If CONCEPTO.Capturado Then
            If CONCEPTO.Cap1 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap1
            ElseIf CONCEPTO.Cap2 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap2
            ElseIf CONCEPTO.Cap3 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap3
            Else
                CONCEPTO.Total = 0
            End If
        End If
    Catch ex As Exception
        MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
    End Try
End Function

Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim CONCEPTO As CLS_CONCEPTO
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTO = mCONCEPTOS.Item("43")
        If CONCEPTO.Capturado Then
            If CONCEPTO.Cap1 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap1
            ElseIf CONCEPTO.Cap2 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap2
            ElseIf CONCEPTO.Cap3 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap3
            Else
                CONCEPTO.Total = 0
            End If
        Else
            ' Division binds tighter than subtraction, so this is 54's annual accumulation minus
            ' half of 71's Total, e.g. 1000 - 200 / 2 = 900.
            CONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
        End If
    Catch ex As Exception
        MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
    End Try
End Function

Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim CONCEPTO As CLS_CONCEPTO
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTO = mCONCEPTOS.Item("43A")
        ' Mirrors the worker-side settlement for concept 43A, using the same formula from concepts
        ' 54 and 71 when not captured.
        If CONCEPTO.Capturado Then
            If CONCEPTO.Cap1 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap1
            ElseIf CONCEPTO.Cap2 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap2
            ElseIf CONCEPTO.Cap3 <> 0 Then
                CONCEPTO.Total = CONCEPTO.Cap3
            Else
                CONCEPTO.Total = 0
            End If
        Else
            CONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
        End If
    Catch ex As Exception
        MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
    End Try
End Function

#End Region

#Region "Economicas"

''' <summary>
''' Computes the food-voucher amount for concept 45, mirrors it into 49, splits it into exempt and
''' taxable parts, and adds the exempt part to EXEN and the taxable part to PGR1. Because of the +=
''' on those totals, calling it twice in one calculation counts the vouchers twice.
''' </summary>
Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DiasPagados As Double
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim i As Integer

    Dim ValeDiario As Double
    Dim VeceSalDia As Double
    Dim PorciPagaDV As Double
    Dim ValesDespensa As Double
    Dim TopeExento As Double
    Dim Exento As Double
    Dim ExentoTopado As Double
    Dim ValesDespensaDIARIOS As Double

    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTO As CLS_CONCEPTO
    '**-------------------------------------------------------------------------------------------
    Try
        PERIODO = mPERIODO
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        ' Paid days here are current-period DVIG + DVAC + SEPD. They drive both the voucher amount
        ' and the exempt cap below.
        DiasPagados = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total

        VeceSalDia = GetSalarioMinimo_(TRABAJADOR, PERIODO)
        ' First use of TopeExento: a cap of 30 times the value from GetSalarioMinimo_, rounded to
        ' whole units. It limits the computed voucher amount only; a captured Cap1 is not capped.
        TopeExento = (VeceSalDia * 30)
        TopeExento = Math.Round(TopeExento, 0)
        With CONCEPTOS.Item("45")
            If .Capturado Then
                ValesDespensa = CONCEPTOS.Item("45").Cap1
            Else
                ' The first letter of the worker type selects which parameter percentage applies.
                ' Both parameters are stored as whole percentages, hence the division by 100.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorciPagaDV = gPARAMS02.ValesDespensaSp / 100
                Else
                    PorciPagaDV = gPARAMS02.ValesDespensaCp / 100
                End If
                ' The *30 and /30 cancel, so the daily voucher is SueldoIntegrado times the
                ' percentage. Example: 400 at 10 percent gives 40 a day; 15 paid days give 600,
                ' below a cap of 3000 when the GetSalarioMinimo_ value is 100.
                ValeDiario = (TRABAJADOR.SueldoIntegrado * 30 * PorciPagaDV) / 30
                ValesDespensa = ValeDiario * DiasPagados
                If ValesDespensa > TopeExento Then
                    ValesDespensa = TopeExento
                End If
            End If
            ' For periods whose category starts with "S", the listed period keys pay no vouchers.
            ' The match is a substring search in the comma-separated list, after capture and
            ' capping.
            If Mid(PERIODO.Categoria, 1, 1) = "S" Then
                If InStr("11301,11303,11305,11307,11309,11310,11312,11314,11316,11318,11320,11322,11323,11325,11327,11329,11331,11333,11334,11336,11338,11340,11342,11344,11345,11347,11349,11351", PERIODO.Clave.Trim) <> 0 Then
                    ValesDespensa = 0
                End If
            End If
            ' Custom rounding to whole units: a fraction above .5 rounds up, while exactly .5 or
            ' less truncates. So 123.51 gives 124 and 123.5 gives 123.
            If ValesDespensa - Decimal.Truncate(ValesDespensa) > 0.5 Then
                ValesDespensa = Decimal.Truncate(ValesDespensa) + 1
            Else
                ValesDespensa = Decimal.Truncate(ValesDespensa)
            End If

            CONCEPTOS.Item("45").Total = ValesDespensa
            CONCEPTOS.Item("49").Total = ValesDespensa

            ' Second use of TopeExento: the exempt cap is now the GetSalarioMinimo_ value times
            ' paid days, independent of the 30-day cap above. Example: 100 * 15 = 1500, so
            ' vouchers of 2000 give 1500 exempt and 500 taxable.
            TopeExento = VeceSalDia * DiasPagados
            ExentoTopado = IIf(CONCEPTOS.Item("45").Total <= TopeExento, CONCEPTOS.Item("45").Total, TopeExento)
            Exento = ExentoTopado

            CONCEPTOS.Item("EX49").Total = Exento
            ' EXEN and PGR1 are running totals shared with other concept methods. The exempt part
            ' goes to EXEN and only the remainder becomes taxable income for the withholding
            ' calculation.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total

            CONCEPTOS.Item("49").Exento = Exento
            CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento


        End With
    Catch ex As Exception
        MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

End Function

#End Region

#Region "Subsidio Por Incapacidad"

''' <summary>
''' Computes the disability subsidy in concept 46 from its captures. The whole amount is taxable and
''' is added to PGR1.
''' </summary>
Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTOS = mCONCEPTOS
        TRABAJADOR = mTRABAJADOR
        With CONCEPTOS.Item("46")
            ' Cap1 is treated as a day count at 40 percent of SueldoDiario, e.g. 500 * 0.4 * 3 =
            ' 600. Cap2 and Cap3 are taken as amounts. If all three are zero, the Total keeps its
            ' prior value and is still added to PGR1.
            If .Cap1 <> 0 Then
                CONCEPTOS.Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS.Item("46").Cap1
            ElseIf .Cap2 <> 0 Then
                CONCEPTOS.Item("46").Total = CONCEPTOS.Item("46").Cap2
            ElseIf .Cap3 <> 0 Then
                CONCEPTOS.Item("46").Total = CONCEPTOS.Item("46").Cap3
            End If
        End With
        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("46").Total
        CONCEPTOS.Item("46").Exento = 0
        CONCEPTOS.Item("46").Gravado = CONCEPTOS.Item("46").Total - CONCEPTOS.Item("46").Exento

    Catch ex As Exception
        MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
    End Try
End Function

#End Region

#Region "AJUSTE AL NETO"

''' <summary>
''' Concept 50 is purely captured; the first nonzero Cap becomes the Total. The full amount is added
''' to PGR1 as taxable with no exempt part.
''' </summary>
Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTOS = mCONCEPTOS
        With CONCEPTOS.Item("50")
            If .Cap1 <> 0 Then
                CONCEPTOS.Item("50").Total = .Cap1
            ElseIf .Cap2 <> 0 Then
                CONCEPTOS.Item("50").Total = .Cap2
            ElseIf .Cap3 <> 0 Then
                CONCEPTOS.Item("50").Total = .Cap3
            End If
        End With
        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("50").Total
        CONCEPTOS.Item("50").Exento = 0
        CONCEPTOS.Item("50").Gravado = CONCEPTOS.Item("50").Total - CONCEPTOS.Item("50").Exento

    Catch ex As Exception
        MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
    End Try
End Function

#End Region

#Region "REGLAMENTO 86 PTU"


''' <summary>
''' Computes tax on the taxable part of concept 31 by a marginal-rate method and writes it to 51B,
''' replacing whatever 51B held.
''' </summary>
Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim Dias As Integer
    Dim Colchon As Double

    Dim BaseCal As Double
    Dim DifBase As Double
    Dim Factor As Double
    Dim ISPT_Anual As Double

    Dim ImpAnual As New CLS_IMPUESTOS
    Dim ImpMensualActual As New CLS_IMPUESTOS
    Dim ImpMensualQUEDANATIvo As New CLS_IMPUESTOS

    Dim SueldoAnualPTU As Double
    Dim SueldoQUEDANATIvo As Double

    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTOS = mCONCEPTOS
        ' The month length comes from the period's start date, so the base salary is SueldoDiario
        ' times 28 to 31 days.
        Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

        '--1
        BaseCal = mTRABAJADOR.SueldoDiario * Dias
        ImpMensualActual.CalculoReglamento113_(BaseCal)
        If CONCEPTOS.Item("31").Reglamento = 86 Then
            '--3
            SueldoAnualPTU = CONCEPTOS.Item("31").Total - CONCEPTOS.Item("EX31").Total
            ' The annual taxable amount is spread to one month as /365 * 30.4 and added to the
            ' salary base. Tax is then recalculated with CalculoReglamento113_ on the larger base.
            SueldoQUEDANATIvo = SueldoAnualPTU / 365 * 30.4
            BaseCal = BaseCal + SueldoQUEDANATIvo
            '--4
            ImpMensualQUEDANATIvo.CalculoReglamento113_(BaseCal)

            ' The tax increase divided by the monthly share gives the marginal rate, which is then
            ' applied to the full annual amount. Example: 3650 gives 304 a month; a tax rise of
            ' 60.8 gives a factor of 0.2 and a tax of 730. The zero check avoids dividing by zero
            ' when there is no taxable amount.
            DifBase = ImpMensualQUEDANATIvo.ISPT - ImpMensualActual.ISPT

            If SueldoQUEDANATIvo <> 0 Then
                Factor = DifBase / SueldoQUEDANATIvo
                ISPT_Anual = SueldoAnualPTU * Factor
            Else
                ISPT_Anual = 0
            End If

        Else
            ISPT_Anual = 0
        End If
        CONCEPTOS.Item("51B").Total = ISPT_Anual

    Catch ex As Exception
        MessageBox.Show("CLS_ALDEVIA.d__REGLAMENTO_86_ : " & ex.Message)
    End Try
End Function


#End Region

#Region "I.S.P.T"
''' <summary>
''' Computes the regular withholding. Taxable income PGR1 is projected to a 30.4166-day month, tax
''' and credit are read from tables, both are prorated back to the days paid, and their difference
''' is split into withholding 51 or a negative balance in 51A.
''' </summary>
Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


    Dim PgrActual As Double
    Dim PgrAcumulado As Double
    Dim PgrAcumuladoHistorico As Double
    Dim PgrAcumuladoGeneral As Double
    Dim PgrHistorico As Double
    Dim PgrGeneral As Double
    Dim DiasPagados As Double
    Dim DiasPagadosMes As Double
    Dim DiasPagadosPrimaDomin As Double

    Dim Impuesto As Double
    Dim ImpuestoGeneral As Double
    Dim CreditoVivienda As Double

    Dim ISPTRetencion As Double

    Dim TablaLimiteInferior As Double
    Dim TablaCuotaFija As Double
    Dim TablaExcedente As Double

    Dim FactorDiasMes As Double
    Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS
    Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
    Dim TablaCreditoVivienda As CLS_TABLAS_IMPUESTOS
    Dim TablaExcedenteFactor As Double
    Dim TablaSubsidioCuotaFija As Double

    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim ANUALES As CLS_COLLECTION_CONCEPTOS
    '**-------------------------------------------------------------------------------------------
    Try
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        ANUALES = mANUALES

        ' This day count uses DPEND where the voucher calculation uses SEPD. DiasPagadosMes adds
        ' the days already paid earlier in the same month, taken from the monthly accumulations.
        DiasPagados = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total
        DiasPagadosMes = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual

        ' In the first period of a month only the current PGR1 is projected, e.g. 5000 over 15
        ' days * 30.4166 = 10138.87. Later periods combine current and month-to-date income and
        ' days, so 5000 + 5000 over 30 days gives the same monthly figure.
        If PERIODO.IsMesInicio Then
            If DiasPagados > 0 Then
                PgrActual = (CONCEPTOS.Item("PGR1").Total / DiasPagados) * 30.4166
            Else
                PgrActual = 0
            End If
        Else
            PgrActual = (CONCEPTOS.Item("PGR1").Total) + (ANUALES.Item("PGR1").AcumuladoMensual)
            If (DiasPagados + DiasPagadosMes) <> 0 Then
                PgrActual = PgrActual / (DiasPagados + DiasPagadosMes)
                PgrActual = PgrActual * 30.4166
            Else
                PgrActual = 0
            End If
        End If
        '' Si el concepto de percepciones esta capturado 
        If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
            CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
            PgrActual = IIf(DiasPagados > 0, (CONCEPTOS.Item("PGR1").Total / DiasPagados) * 30.4166, 0)
        ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
            CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
            PgrActual = IIf(DiasPagados > 0, (CONCEPTOS.Item("PGR1").Total / DiasPagados) * 30.4166, 0)
        ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
            CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
            PgrActual = IIf(DiasPagados > 0, (CONCEPTOS.Item("PGR1").Total / DiasPagados) * 30.4166, 0)
        End If

        '** calcular el impuesto
        TablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrActual)
        TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrActual)
        TablaCreditoVivienda = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrActual)

        TablaLimiteInferior = TablaImpuesto.LimiteInferior
        TablaCuotaFija = TablaImpuesto.CuotaFija
        TablaExcedenteFactor = TablaImpuesto.Excedente / 100

        ' Bracket formula: (income - lower limit) * excess rate + fixed quota. The table stores
        ' the excess rate as a percentage.
        Impuesto = (((PgrActual - TablaLimiteInferior) * TablaExcedenteFactor) + TablaCuotaFija)
        If PERIODO.IsMesInicio Then
            CONCEPTOS.Item("IMP1").Total = ((Impuesto / 30.4166) * DiasPagados)
        Else
            ' Outside the first period, the monthly tax is prorated to all days paid this month,
            ' and what was already withheld this month is subtracted. Example: 1000 / 30.4166 * 30
            ' = 986.3, minus 500 withheld gives 486.3.
            CONCEPTOS.Item("IMP1").Total = ((Impuesto / 30.4166) * (DiasPagados + DiasPagadosMes)) - ANUALES.Item("IMP1").AcumuladoMensual

        End If

        ' The tax override applies only when IMP1 is flagged captured. The CRED override below
        ' applies on any nonzero Cap, with no flag check.
        If CONCEPTOS.Item("IMP1").Capturado Then
            If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            ElseIf CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2
            ElseIf CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
            End If
        End If

        CONCEPTOS.Item("SUBS").Total = 0
        CONCEPTOS.Item("SUBN").Total = 0

        TablaSubsidioCuotaFija = TablaCreditoVivienda.CuotaFija

        ' The credit uses the same proration and month-to-date subtraction as the tax, so both
        ' sides of the difference cover the same days.
        If PERIODO.IsMesInicio Then
            CONCEPTOS.Item("CRED").Total = ((TablaSubsidioCuotaFija / 30.4166) * DiasPagados)
        Else
            CONCEPTOS.Item("CRED").Total = ((TablaSubsidioCuotaFija / 30.4166) * (DiasPagados + DiasPagadosMes)) - ANUALES.Item("CRED").AcumuladoMensual
        End If

        If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
            CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
        ElseIf CONCEPTOS.Item("CRED").Cap2 <> 0 Then
            CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
        ElseIf CONCEPTOS.Item("CRED").Cap3 <> 0 Then
            CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
        End If
        '' se calculo el impuesto contra el subsidio 
        ISPTRetencion = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

        ' A positive difference is withheld in 51. Otherwise 51A receives the difference as a
        ' negative or zero amount, and 51 is zeroed. Exactly one of the two is nonzero unless the
        ' difference is 0.
        If ISPTRetencion > 0 Then
            CONCEPTOS.Item("51").Total = ISPTRetencion
            CONCEPTOS.Item("51A").Total = 0
        Else
            CONCEPTOS.Item("51").Total = 0
            CONCEPTOS.Item("51A").Total = ISPTRetencion
        End If

        If CONCEPTOS.Item("51").Capturado Then
            If CONCEPTOS.Item("51").Cap1 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
            ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
            ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
            End If
        End If

        If CONCEPTOS.Item("51A").Cap1 <> 0 Then
            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
        ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
        ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
        End If


    Catch ex As Exception
        MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
End Function

''' <summary>
''' Withholding variant that takes PGR1 as already monthly, with no day projection or month-to-date
''' accumulation. Tax and credit come from the tables named by the period's Tabla_Ispt.
''' </summary>
Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


    Dim PgrActualMensual As Double
    Dim ImpuestoRetencion As Double
    Dim CreditoVivienda As Double

    Dim ImpuestoMensual As Double
    Dim CreditoViviendaMensual As Double
    Dim ImpuestoRetencionMensual As Double

    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    '**-------------------------------------------------------------------------------------------
    Try
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO

        PgrActualMensual = CONCEPTOS.Item("PGR1").Total

        ImpuestoMensual = 0
        CreditoViviendaMensual = 0


        ' With no positive taxable income, both the tax and the credit stay 0 and no table is
        ' consulted.
        If PgrActualMensual > 0 Then
            ImpuestoMensual = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PgrActualMensual)
            CreditoViviendaMensual = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PgrActualMensual)
        End If

        '*** MENSUAL
        CONCEPTOS.Item("IMP1").Total = ImpuestoMensual
        CONCEPTOS.Item("CRED").Total = CreditoViviendaMensual
        ImpuestoRetencionMensual = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

        ' When the difference is exactly 0, neither 51 nor 51A is written here, so both keep
        ' whatever Total they already held.
        If ImpuestoRetencionMensual > 0 Then
            CONCEPTOS.Item("51").Total = ImpuestoRetencionMensual
            CONCEPTOS.Item("51A").Total = 0
        ElseIf ImpuestoRetencionMensual < 0 Then
            CONCEPTOS.Item("51").Total = 0
            CONCEPTOS.Item("51A").Total = ImpuestoRetencionMensual
        End If
        '' CONCEPTOS MANUALES MENSUALES CAPTURADOS 
        If CONCEPTOS.Item("51").Capturado Then
            CONCEPTOS.Item("51A").Total = 0
            If CONCEPTOS.Item("51").Cap1 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
            ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
            ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
            End If
        End If

        If CONCEPTOS.Item("51A").Capturado Then
            CONCEPTOS.Item("51").Total = 0
            If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
            ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
            ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
            End If
        End If


    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
End Function
''' <summary>
''' Computes tax on the taxable part of concepts 30 and 21 by the same marginal-rate method on a
''' fixed 30-day base, and stores their sum in 51B. For special periods it then clears the regular
''' withholding concepts.
''' </summary>
Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim Dias As Integer
    Dim Colchon As Double

    Dim BaseCal As Double
    Dim DifBase As Double
    Dim Factor As Double
    Dim ISPT_Anual As Double
    Dim ISPT_PrimaVacacional As Double

    Dim ImpMensualActual As New CLS_IMPUESTOS
    Dim ImpMensualQUEDANATIvo As New CLS_IMPUESTOS
    Dim ImpMensualPrimaVacacional As New CLS_IMPUESTOS

    Dim AguiAnual As Double
    Dim AguiQUEDANATIvo As Double
    Dim BaseCalAguinaldo As Double

    Dim PrimaVacacionalAnual As Double
    Dim PrimaVacacionalQUEDANATIvo As Double
    Dim BaseCalPrimaVacacional As Double

    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTOS = mCONCEPTOS
        Dias = 30

        '--1
        BaseCal = mTRABAJADOR.SueldoDiario * Dias
        ImpMensualActual.CalculoReglamento113_(BaseCal)

        If CONCEPTOS.Item("30").Reglamento = 86 Then
            ' A capture in 51B, or else in 51D, supplies the concept 30 tax directly through Cap1
            ' and skips the proportional calculation. Concept 21 below has no such override.
            If CONCEPTOS.Item("51B").Capturado Then
                ISPT_Anual = CONCEPTOS.Item("51B").Cap1
            ElseIf CONCEPTOS.Item("51D").Capturado Then
                ISPT_Anual = CONCEPTOS.Item("51D").Cap1
            Else
                '--3
                AguiAnual = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                ' Here the monthly share is /365 * 30, not * 30.4. Example: 3650 gives 300; a tax
                ' rise of 45 gives a factor of 0.15 and a tax of 547.5.
                AguiQUEDANATIvo = AguiAnual / 365 * Dias
                BaseCalAguinaldo = BaseCal + AguiQUEDANATIvo
                '--4
                ImpMensualQUEDANATIvo.CalculoReglamento113_(BaseCalAguinaldo)

                DifBase = ImpMensualQUEDANATIvo.ISPT - ImpMensualActual.ISPT

                If AguiQUEDANATIvo <> 0 Then
                    Factor = DifBase / AguiQUEDANATIvo
                    ISPT_Anual = AguiAnual * Factor
                Else
                    ISPT_Anual = 0
                End If

            End If


        Else
            ISPT_Anual = 0
        End If

        If CONCEPTOS.Item("21").Reglamento = 86 Then
            '--3
            PrimaVacacionalAnual = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
            PrimaVacacionalQUEDANATIvo = PrimaVacacionalAnual / 365 * Dias
            BaseCalPrimaVacacional = BaseCal + PrimaVacacionalQUEDANATIvo
            '--4
            ImpMensualPrimaVacacional.CalculoReglamento113_(BaseCalPrimaVacacional)

            DifBase = ImpMensualPrimaVacacional.ISPT - ImpMensualActual.ISPT

            If PrimaVacacionalQUEDANATIvo <> 0 Then
                Factor = DifBase / PrimaVacacionalQUEDANATIvo
                ISPT_PrimaVacacional = PrimaVacacionalAnual * Factor
            Else
                ISPT_PrimaVacacional = 0
            End If

        Else
            ISPT_PrimaVacacional = 0
        End If
        ' This overwrites 51B, including any value placed there earlier. d_51B_AJUSTE_ALSO writes
        ' 51B, so whichever of the two runs later decides the final 51B.
        CONCEPTOS.Item("51B").Total = ISPT_Anual + ISPT_PrimaVacacional

        ' For periods flagged IsEspecial but not IsEspecial2, the regular withholding concepts are
        ' zeroed. This only holds if the method runs after the withholding methods that write
        ' these same four concepts.
        If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
            CONCEPTOS.Item("51A").Total = 0
            CONCEPTOS.Item("51").Total = 0
            CONCEPTOS.Item("IMP1").Total = 0
            CONCEPTOS.Item("CRED").Total = 0
        End If


    Catch ex As Exception
        MessageBox.Show("CLS_ALDEVIA.d__REGLAMENTO_86_ : " & ex.Message)
    End Try
End Function


''' <summary>
''' Applies the effective tax rate of the worker's monthly salary to PGR3 and stores the result in
''' 51C. Unlike its neighbours, it takes a CLS_TRABAJADOR rather than a CLS_TRABAJADORc.
''' </summary>
Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim Dias As Integer 'Dias del mes de pago
    Dim BaseCal As Double
    Dim Factor As Double 'Proporcion del impuesto sobre la base
    Dim ImpMensual As Double
    Dim ISPT_Mensual As Double

    Dim ImpMensualActual As New CLS_IMPUESTOS

    Try
        CONCEPTOS = mCONCEPTOS
        Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

        '1. Base de calculo
        BaseCal = mTRABAJADOR.SueldoDiario * Dias


        ' The check avoids dividing by a zero base. With no salary, 51C is left untouched.
        ' Example: tax 1500 on a base of 15000 gives a factor of 0.1, and PGR3 2000 gives 200.
        If BaseCal > 0 Then
            ImpMensualActual.CalculoReglamento113_(BaseCal) 'Base de calculo se carga la propiedad
            Factor = ImpMensualActual.ISPT / BaseCal
            ImpMensual = CONCEPTOS.Item("PGR3").Total
            ISPT_Mensual = ImpMensual * Factor
            CONCEPTOS.Item("51C").Total = ISPT_Mensual
        End If

    Catch ex As Exception
        MessageBox.Show("CLS_ALDEVIA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try
End Function

''' <summary>
''' 51D is only set when captured: Cap1 when Cap3 is zero, otherwise the fixed 0.01. When not
''' captured, the Total is left as is.
''' </summary>
Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Try
        With mCONCEPTOS.Item("51D")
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
''' The first nonzero capture overrides 51B. With all captures at zero, any value computed earlier
''' in 51B stays in place.
''' </summary>
Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    '**-------------------------------------------------------------------------------------------
    Try
        CONCEPTOS = mCONCEPTOS
        With CONCEPTOS.Item("51B")
            If .Cap1 <> 0 Then
                CONCEPTOS.Item("51B").Total = .Cap1
            ElseIf .Cap2 <> 0 Then
                CONCEPTOS.Item("51B").Total = .Cap2
            ElseIf .Cap3 <> 0 Then
                CONCEPTOS.Item("51B").Total = .Cap3
            End If
        End With
    Catch ex As Exception
        MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
    End Try
End Function


''' <summary>
''' Concept 51C is either a Cap1 capture, or else it is built by deducting from the worker's
''' outstanding balances recorded for 51C.
''' </summary>
Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Dim Diferencia As Double
    '*--------------------------------------------------------------------------------------------
    Try
        With mCONCEPTOS.Item("51C")
            If .Capturado Then
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                Else
                    .Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    ' For each 51C balance, the scheduled deduction is taken when the balance
                    ' exceeds it; otherwise the whole remaining balance is taken. Example: balance
                    ' 1000 and deduction 300 give Total += 300 and Saldo 700; balance 200 gives
                    ' Total += 200 and Saldo 0.
                    For Each SALDO As CLS_SALDOS In mSALDOS
                        If SALDO.ClaveConcepto = "51C" Then
                            Diferencia = SALDO.Saldo - SALDO.Descuento
                            ' Total is accumulated with += onto its existing value, so several 51C
                            ' balances add up. Saldo, however, is overwritten, so it reflects only
                            ' the last matching balance.
                            mCONCEPTOS.Item("51C").Total += IIf(Diferencia > 0, SALDO.Descuento, SALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(Diferencia > 0, Diferencia, 0)
                        End If
                    Next
                End If
            End If
        End With

    Catch ex As Exception
        MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
    End Try
End Function

#End Region

End Class
