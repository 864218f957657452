' Payroll formula routines for one worker and one period, each reading and writing entries of a
' shared concept collection keyed by code (Total, Exento, Gravado, Cap1 to Cap3, Capturado). Most
' routines let a captured amount override the formula, and the first nonzero of Cap1, Cap2 and
' Cap3 wins. PGR1 accumulates taxable income: routines 45 and 50 add to it, and the tax routines
' read it, so those routines need to run first for their amounts to be taxed. The tax routines
' look up bracket tables with a projected monthly income and split the result into withholding
' (51) or a negative balance (51A). Exceptions are shown in a message box and swallowed, so a
' failing routine can leave its concepts partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TYP_GLOBALES

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 44 changes only when captured, taking the first nonzero of Cap1, Cap2, Cap3, or zero
    ''' when all three are zero. With no capture, Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                ' Exempt and taxable parts are reset on every call, captured or not, so concept 44
                ' never adds to the taxable split.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule as concept 44, but Exit Try jumps straight past End Try once
    ''' a value is found. Unlike concept 44, Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        Exit Try
                    End If
                    If .Cap2 <> 0 Then
                        .Total = .Cap2
                        Exit Try
                    End If
                    If .Cap3 <> 0 Then
                        .Total = .Cap3
                        Exit Try
                    End If
                    ' Reached only when Cap1, Cap2 and Cap3 are all zero on a captured concept.
                    .Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount is taken from the first nonzero Cap, or zero when all three are zero.
    ''' Without a capture, Total is computed from concepts 54 and 71.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        Exit Try
                    End If
                    If .Cap2 <> 0 Then
                        .Total = .Cap2
                        Exit Try
                    End If
                    If .Cap3 <> 0 Then
                        .Total = .Cap3
                        Exit Try
                    End If
                    .Total = 0
                Else
                    ' Division binds tighter than subtraction, so only concept 71 is halved: an
                    ' annual accumulation of 1000 on concept 54 and a concept 71 total of 200 give
                    ' 1000 - 100 = 900.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        Exit Try
                    End If
                    If .Cap2 <> 0 Then
                        .Total = .Cap2
                        Exit Try
                    End If
                    If .Cap3 <> 0 Then
                        .Total = .Cap3
                        Exit Try
                    End If
                    .Total = 0
                Else
                    ' The uncaptured amount uses the same formula as concept 43, on 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '45 VALES DESPENSA 50% del sm df al mes
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 45 for the days worked this period, caps it at 15.2 daily minimum
        ' amounts, then records the whole amount as taxable and adds it to PGR1.
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Efectuar Cálculos
            Dim DiasP As Double = CONCEPTOS("DVIG").Cap1 + CONCEPTOS("DVAC").Total
            Dim SMG As Double
            ' Workers whose Aplica_Uma is exactly "SI" are capped with the daily UMA; every other
            ' value falls back to the daily minimum wage.
            SMG = IIf(TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The monthly cap is 15.2 days of that daily base, rounded to a whole amount: a base
            ' of 100 gives 1520.
            Dim SMG_AD As Double = SMG * 15.2
            SMG_AD = Round(SMG_AD, 0)
            Dim por_exento As Double
            Dim DV As Double
            Dim DVE As Double
            ' A captured concept 45 uses Cap1 as a daily amount times the period days. Cap2 and
            ' Cap3 are ignored, and a zero Cap1 gives zero.
            If CONCEPTOS("45").Capturado Then
                If CONCEPTOS("45").Cap1 <> 0 Then
                    DV = CONCEPTOS("45").Cap1 * DiasP
                Else
                    DV = 0
                End If
            Else
                ' The first character of the trimmed worker type selects the percentage: "S" uses
                ' ValesDespensaSp, and anything else, including an empty type, uses
                ' ValesDespensaCp. For example, a daily salary of 300 over 15 days at 0.1 gives
                ' 450.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    por_exento = gPARAMS02.ValesDespensaSp
                    DV = TRABAJADOR.SueldoDiario * DiasP * por_exento

                Else
                    por_exento = gPARAMS02.ValesDespensaCp
                    DV = TRABAJADOR.SueldoDiario * DiasP * por_exento
                End If

            End If

            ' The cap applies to captured and computed amounts alike, so a computed 2000 against a
            ' cap of 1520 is stored as 1520.
            If DV > SMG_AD Then DV = SMG_AD

            CONCEPTOS("45").Total = DV
            SMG_AD = SMG * DiasP
            DVE = IIf(CONCEPTOS("45").Total <= SMG_AD, CONCEPTOS("45").Total, SMG_AD)
            ' The whole amount of concept 45 is treated as taxable and none of it as exempt.
            CONCEPTOS("45").Exento = 0
            CONCEPTOS("45").Gravado = CONCEPTOS("45").Total
            ' EX49 is forced to zero, so the EXEN addition adds nothing, and PGR1 grows by the
            ' full concept 45 total.
            CONCEPTOS("EX49").Total = 0
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += (CONCEPTOS("45").Total - CONCEPTOS("EX49").Total)
            ' Concept 49 is also marked fully taxable here, using whatever Total it already
            ' carries.
            CONCEPTOS("49").Exento = 0
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 is computed only when the Subsidio_Incap parameter is nonzero, and that parameter
    ''' also decides whether the amount is exempt or taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 is multiplied by 40% of the daily salary: a salary of 500 and Cap1 of 3
                    ' give 500 × 0.4 × 3 = 600.
                    If .Item("46").Cap1 <> 0 Then
                        'Porcentaje
                        .Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    Else
                        If .Item("46").Cap2 <> 0 Then
                            'SueldoDiario
                            .Item("46").Total = TRABAJADOR.SueldoDiario * .Item("46").Cap2
                        Else
                            ' When all three Caps are zero, Total keeps its previous value, and
                            ' that value is then split below.
                            If .Item("46").Cap3 <> 0 Then
                                'Importe Directo
                                .Item("46").Total = .Item("46").Cap3
                            End If
                        End If
                    End If
                    ' A parameter value of 1 makes the whole amount taxable. Any other nonzero
                    ' value makes it fully exempt.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero Cap. Otherwise Total keeps its previous value.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                Else
                    If .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    Else
                        If .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        End If
                    End If
                End If
                ' The amount is added to PGR1 on every call, even when no Cap was set, so calling
                ' this twice counts it twice.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax caused by concept 31 under rule 86. It spreads the taxable part over
    ''' a month, taxes the regular salary with and without that share, and applies the resulting
    ''' marginal rate to the whole taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_ARETp = New CLS_IMPUESTOS
        Dim OBJ_ARET = New CLS_IMPUESTOS
        Dim OBJ_ARETEX = New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The base month is the real length of the month in which the period starts, so
            ' February gives 28 or 29 days.
            Dim DiasP As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim BaseGravable_MensualP As Double
            BaseGravable_MensualP = mTRABAJADOR.SueldoDiario * DiasP
            ' CalculoReglamento113_ leaves its result in the object's ISPT property, so each base
            ' needs its own CLS_IMPUESTOS instance to keep both results.
            OBJ_ARETp.CalculoReglamento113_(BaseGravable_MensualP)

            'Reglamento ISR numeral 86
            If CONCEPTOS("31").Reglamento = 86 Then
                Dim PorGravar As Double
                Dim PerGravar As Double
                Dim PorPagarExtra As Double
                Dim PerPagarExtra As Double
                Dim BaseGravable_MensualPTU As Double

                ' Only the part of concept 31 that is not covered by EX31 is taxed.
                PorGravar = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                ' The taxable amount is converted to a monthly share: 3650 gives 3650 / 365 × 30.4
                ' = 304.
                PerGravar = PorGravar / 365 * 30.4
                BaseGravable_MensualPTU = BaseGravable_MensualP + PerGravar
                OBJ_ARET.CalculoReglamento113_(BaseGravable_MensualPTU)
                ' The difference between the two taxes is the tax caused by the monthly share
                ' alone.
                PorPagarExtra = OBJ_ARET.ISPT - OBJ_ARETp.ISPT
                ' The extra tax divided by the monthly share gives a rate, which is then applied
                ' to the full taxable amount. An extra tax of 30.4 on a share of 304 is a rate of
                ' 0.1, so 3650 gives 365. A zero share skips the division.
                If PerGravar <> 0 Then
                    PerPagarExtra = PorPagarExtra / PerGravar
                    CONCEPTOS("51B").Total = PorGravar * PerPagarExtra
                Else
                    CONCEPTOS("51B").Total = 0
                End If
            Else
                CONCEPTOS("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's income tax, employment subsidy and credit from PGR1 projected to a
    ''' monthly amount. Outside the first period of a month, it works on cumulative totals and
    ''' subtracts what earlier periods already recorded. The net amount goes to 51 when positive, or
    ''' to 51A otherwise.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside Try so the Catch block can still read the worker's key.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Period days are the totals of DVIG, DVAC and DPEND, so those concepts must be
            ' computed before this routine runs.
            Dim DiasP As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total
            ' Days already paid earlier in the same month come from the worker's stored prior
            ' values.
            Dim DiasAnterior As Double = TRABAJADOR.DVIG_anterior + TRABAJADOR.DIAS_anterior + TRABAJADOR.DPEND_anterior

            Dim SPG1mensual As Double
            ' In the first period of a month, PGR1 is scaled to 30.4166 days: 5000 over 15 days
            ' projects to 5000 / 15 × 30.4166 ≈ 10138.87. Zero days give a zero projection.
            If PERIODO.IsMesInicio Then
                If DiasP > 0 Then
                    SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * 30.4166 'Month
                Else
                    SPG1mensual = 0
                End If
            Else
                ' In later periods, this period's and earlier PGR1 are added and divided by all
                ' days in the month before scaling, so the brackets reflect the whole month so
                ' far.
                SPG1mensual = CONCEPTOS("PGR1").Total + TRABAJADOR.PGR1_anterior
                If DiasP + DiasAnterior <> 0 Then
                    SPG1mensual /= (DiasP + DiasAnterior)
                    SPG1mensual *= 30.4166 'Month
                Else
                    SPG1mensual = 0
                End If
            End If



            ' A nonzero PGR1 Cap replaces the PGR1 total and recomputes the projection from this
            ' period's days alone, dropping the earlier-period accumulation.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * 30.4166 'Month
            Else
                If CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * 30.4166 'Month
                Else
                    If CONCEPTOS("PGR1").Cap3 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                        SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * 30.4166 'Month
                    End If
                End If
            End If

            Dim TabH As CLS_TABLAS_IMPUESTOS
            Dim TabH2 As CLS_TABLAS_IMPUESTOS
            Dim TabH3 As CLS_TABLAS_IMPUESTOS
            ' The three tables are looked up by the same projected amount: 113 gives the tax
            ' bracket, 114 the subsidy bracket and 115 the credit.
            TabH = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SPG1mensual)
            TabH2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SPG1mensual)
            TabH3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SPG1mensual)

            Dim Limite As Double
            Dim CuotaFija As Double
            Dim PorEx As Double
            Dim ISRg As Double
            Dim ISR As Double

            Dim Limite2 As Double
            Dim CuotaFija2 As Double
            Dim PorEx2 As Double
            Dim SUBSg As Double


            Dim CuotaFija3 As Double
            Dim CREDITO As Double

            Dim ImportePagoProv As Double

            Limite = TabH.LimiteInferior
            CuotaFija = TabH.CuotaFija
            PorEx = TabH.Excedente / 100
            ' Bracket tax is the excess over the lower limit times the percentage, plus the fixed
            ' fee. For example, 10000 against a limit of 8000 at 20% with a fee of 500 gives 2000
            ' × 0.2 + 500 = 900.
            ISRg = (SPG1mensual - Limite) * PorEx + CuotaFija
            If PERIODO.IsMesInicio Then
                CONCEPTOS("IMP1").Total = ISRg / 30.4166 * DiasP 'Month
            Else
                ' The monthly tax is prorated to all days so far, and the IMP1 already recorded in
                ' earlier periods is subtracted, leaving this period's share.
                CONCEPTOS("IMP1").Total = ISRg / 30.4166 * (DiasP + DiasAnterior) - TRABAJADOR.IMP1_anterior
            End If
            ' A captured IMP1 replaces the computed tax. This happens before SUBS, CRED and the
            ' net amount are derived from it, so the override flows into 51 and 51A.
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    If CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    Else
                        If CONCEPTOS("IMP1").Cap3 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                        End If
                    End If
                End If
            End If

            Limite2 = TabH2.LimiteInferior
            CuotaFija2 = TabH2.CuotaFija
            PorEx2 = TabH2.Excedente / 100
            ' The subsidy multiplies the excess over the table 114 limit by both the table 113
            ' rate and the table 114 rate, adds the table 114 fee, and scales the result by
            ' FactorSubcidio.
            SUBSg = ((((SPG1mensual - Limite2) * PorEx) * PorEx2) + CuotaFija2) * gPARAMS02.FactorSubcidio
            If PERIODO.IsMesInicio Then
                CONCEPTOS("SUBS").Total = SUBSg / 30.4166 * DiasP
                ' SUBN holds the part of the unscaled subsidy that FactorSubcidio removed, so SUBS
                ' plus SUBN equals the unscaled subsidy, prorated to the days.
                CONCEPTOS("SUBN").Total = (((SPG1mensual - Limite2) * PorEx * PorEx2) + CuotaFija2 - SUBSg) / 30.4166 * DiasP
            Else
                ' SUBS subtracts the amount recorded in earlier periods, the same way IMP1 does.
                CONCEPTOS("SUBS").Total = SUBSg / 30.4166 * (DiasP + DiasAnterior) - TRABAJADOR.SUBS_anterior
                CONCEPTOS("SUBN").Total = (((SPG1mensual - Limite2) * PorEx * PorEx2) + CuotaFija2 - SUBSg) / 30.4166 * (DiasP + DiasAnterior)
            End If

            ' The credit is only the fixed fee from table 115, prorated to the days like the tax.
            CuotaFija3 = TabH3.CuotaFija
            If PERIODO.IsMesInicio Then
                CONCEPTOS("CRED").Total = CuotaFija3 / 30.4166 * DiasP 'Month
            Else
                CONCEPTOS("CRED").Total = CuotaFija3 / 30.4166 * (DiasP + DiasAnterior) - TRABAJADOR.CRED_anterior
            End If

            ' Nonzero CRED Caps override the computed credit even without the Capturado flag.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            Else
                If CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                Else
                    If CONCEPTOS("CRED").Cap3 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                    End If
                End If
            End If

            ' Net withholding is the tax minus subsidy and credit. For example, IMP1 900 with CRED
            ' 1000 gives -100, which goes to 51A as a negative value while 51 is set to zero.
            ImportePagoProv = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            If ImportePagoProv > 0 Then
                CONCEPTOS("51").Total = ImportePagoProv
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ImportePagoProv
            End If
            ' A captured 51 overrides the withholding without clearing 51A.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                Else
                    If CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    Else
                        If CONCEPTOS("51").Cap3 <> 0 Then
                            CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                        End If
                    End If
                End If
            End If
            ' 51A Caps apply even without the Capturado flag, and 51 is not cleared afterwards.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            Else
                If CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                Else
                    If CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes tax and subsidy directly from the named table in the period's Tabla_Ispt, using PGR1
    ''' as it stands with no monthly projection and no prior-period accumulation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim ingresosGravables As Double = CONCEPTOS("PGR1").Total

            Dim ISR As Double = 0
            Dim ISRSubsidio As Double = 0
            ' Zero or negative taxable income skips both lookups, so IMP1 and CRED become zero.
            If ingresosGravables > 0 Then
                ISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ingresosGravables)


                ISRSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ingresosGravables)
            End If

            ' CRED receives the subsidy from the table, and the net amount is the tax minus that
            ' value.
            CONCEPTOS("IMP1").Total = ISR
            CONCEPTOS("CRED").Total = ISRSubsidio


            Dim ImportePagoProv As Double = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If ImportePagoProv > 0 Then
                CONCEPTOS("51").Total = ImportePagoProv
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ImportePagoProv
            End If


            ' A captured 51 clears 51A first. If all its Caps are zero, 51 keeps the computed
            ' value.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51A").Total = 0
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                Else
                    If CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    Else
                        If CONCEPTOS("51").Cap3 <> 0 Then
                            CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                        End If
                    End If
                End If
            End If
            ' This check runs second, so when both concepts are captured, 51 ends at zero and 51A
            ' keeps its captured amount.
            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                Else
                    If CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    Else
                        If CONCEPTOS("51A").Cap3 <> 0 Then
                            CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects PGR1 to a 30.4166-day month and computes the tax and credit without any subsidy or
    ''' prior-period accumulation. The net amount is split into 51 or 51A, and a captured side
    ''' clears the other.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasProyectaP As Double
            DiasProyectaP = gPARAMS02.DiasProyecta
            DiasProyectaP = 30.4166
            ' Period days here also include the captured 20A value on top of the DVIG, DVAC and
            ' DPEND totals.
            Dim DiasP As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("20A").Cap1 + CONCEPTOS("DPEND").Total
            ' The projection is taken before the zero-day check, and it is recomputed after any
            ' PGR1 Cap override.
            Dim SPG1mensual As Double = CONCEPTOS("PGR1").Total / DiasP * DiasProyectaP

            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * DiasProyectaP
            Else
                If CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * DiasProyectaP
                Else
                    If CONCEPTOS("PGR1").Cap3 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                        SPG1mensual = CONCEPTOS("PGR1").Total / DiasP * DiasProyectaP
                    End If
                End If
            End If
            ' Zero days force a zero projection after any override, so the brackets are looked up
            ' at zero.
            If DiasP = 0 Then SPG1mensual = 0

            Dim TabH As CLS_TABLAS_IMPUESTOS
            Dim TabH2 As CLS_TABLAS_IMPUESTOS
            Dim TabH3 As CLS_TABLAS_IMPUESTOS
            TabH = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SPG1mensual)
            TabH2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SPG1mensual)
            TabH3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SPG1mensual)

            Dim Limite As Double
            Dim CuotaFija As Double
            Dim PorEx As Double
            Dim ISRg As Double
            Dim ISR As Double

            Dim SUBSg As Double

            Dim CuotaFija3 As Double
            Dim CREDITO As Double

            Dim ImportePagoProv As Double

            Limite = TabH.LimiteInferior
            CuotaFija = TabH.CuotaFija
            PorEx = TabH.Excedente / 100
            ISRg = (SPG1mensual - Limite) * PorEx + CuotaFija
            ' The monthly tax is prorated back to this period's days only.
            CONCEPTOS("IMP1").Total = ISRg / DiasProyectaP * DiasP
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    If CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    Else
                        If CONCEPTOS("IMP1").Cap3 <> 0 Then
                            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                        End If
                    End If
                End If
            End If

            ' This variant records no subsidy, so the net amount is the tax minus the table 115
            ' credit.
            CONCEPTOS("SUBS").Total = 0
            CONCEPTOS("SUBN").Total = 0

            CuotaFija3 = TabH3.CuotaFija
            ' The table 115 fee is prorated to the days. Nonzero Caps replace it even without the
            ' Capturado flag.
            CONCEPTOS("CRED").Total = CuotaFija3 / DiasProyectaP * DiasP
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            Else
                If CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                Else
                    If CONCEPTOS("CRED").Cap3 <> 0 Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                    End If
                End If
            End If

            ImportePagoProv = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            If ImportePagoProv > 0 Then
                CONCEPTOS("51").Total = ImportePagoProv
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ImportePagoProv
            End If
            ' A captured 51 clears 51A after taking its value.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                Else
                    If CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    Else
                        If CONCEPTOS("51").Cap3 <> 0 Then
                            CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                        End If
                    End If
                End If
                CONCEPTOS("51A").Total = 0
            End If
            ' A captured 51A clears 51, and this check runs last, so it wins when both concepts
            ' are captured.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                Else
                    If CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    Else
                        If CONCEPTOS("51A").Cap3 <> 0 Then
                            CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                        End If
                    End If
                End If
                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B as the sum of two rule-86 extra taxes, one for concept 30 and one for concept 21,
    ''' each computed with the marginal-rate method on a 30-day month. In periods flagged IsEspecial
    ''' but not IsEspecial2, the regular tax concepts are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_ARETp = New CLS_IMPUESTOS
        Dim OBJ_ARET = New CLS_IMPUESTOS
        Dim OBJ_ARET2 = New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The month is fixed at 30 days here, both for the salary base and for the monthly
            ' share: a taxable 7300 gives 7300 / 365 × 30 = 600.
            Dim DiasP As Integer = 30
            Dim BaseGravable_MensualP As Double
            BaseGravable_MensualP = mTRABAJADOR.SueldoDiario * DiasP

            OBJ_ARETp.CalculoReglamento113_(BaseGravable_MensualP)
            Dim Valor As Double
            Dim Valor2 As Double
            'Reglamento ISR numeral 86
            If CONCEPTOS("30").Reglamento = 86 Then
                Dim PorGravar As Double
                Dim PerGravar As Double
                Dim PorPagarExtra As Double
                Dim PerPagarExtra As Double
                Dim BaseGravable_MensualPTU As Double
                ' A captured 51B or 51D supplies the concept 30 part directly from its Cap1, and
                ' 51B takes priority. The computation below runs only when neither is captured.
                If CONCEPTOS("51B").Capturado Then
                    Valor = CONCEPTOS("51B").Cap1
                Else
                    If CONCEPTOS("51D").Capturado Then
                        Valor = CONCEPTOS("51D").Cap1
                    Else
                        ' Only the part of concept 30 not covered by EX30 is taxed, and the extra
                        ' tax divided by the monthly share is applied to the whole taxable amount.
                        PorGravar = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                        PerGravar = PorGravar / 365 * DiasP
                        BaseGravable_MensualPTU = BaseGravable_MensualP + PerGravar
                        OBJ_ARET.CalculoReglamento113_(BaseGravable_MensualPTU)
                        PorPagarExtra = OBJ_ARET.ISPT - OBJ_ARETp.ISPT
                        If PerGravar <> 0 Then
                            PerPagarExtra = PorPagarExtra / PerGravar
                            Valor = PorGravar * PerPagarExtra
                        Else
                            Valor = 0
                        End If
                    End If
                End If
            Else
                Valor = 0
            End If

            ' Concept 21 uses the same method against the same salary-only tax, but has no
            ' captured shortcut.
            If CONCEPTOS("21").Reglamento = 86 Then
                Dim PorGravar2 As Double
                Dim PerGravar2 As Double
                Dim PorPagarExtra2 As Double
                Dim PerPagarExtra2 As Double
                Dim BaseGravable_MensualPTU2 As Double


                PorGravar2 = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                PerGravar2 = PorGravar2 / 365 * DiasP
                BaseGravable_MensualPTU2 = BaseGravable_MensualP + PerGravar2
                OBJ_ARET2.CalculoReglamento113_(BaseGravable_MensualPTU2)
                PorPagarExtra2 = OBJ_ARET2.ISPT - OBJ_ARETp.ISPT
                If PerGravar2 <> 0 Then
                    PerPagarExtra2 = PorPagarExtra2 / PerGravar2
                    Valor2 = PorGravar2 * PerPagarExtra2
                Else
                    Valor2 = 0
                End If
            Else
                Valor2 = 0
            End If
            ' Because 51B is rebuilt here, a captured 51B value only flows through the concept 30
            ' part, and the concept 21 part is added to it.
            CONCEPTOS("51B").Total = Valor + Valor2
            ' In these periods only 51B carries tax: withholding, negative balance, tax and credit
            ' are all zeroed.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the PGR3 income at the worker's effective rate, meaning the tax on a full month of
    ''' salary divided by that salary. This routine takes a CLS_TRABAJADOR rather than the
    ''' CLS_TRABAJADORc used elsewhere.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TasaP As Double = 0
        Dim OBJ_ARETp = New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The salary month uses the real number of days in the month in which the period
            ' starts.
            Dim DiasP As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim BaseGravable_MensualP As Double
            BaseGravable_MensualP = mTRABAJADOR.SueldoDiario * DiasP
            OBJ_ARETp.CalculoReglamento113_(BaseGravable_MensualP)
            ' Effective rate example: a monthly base of 15000 with a tax of 1500 gives a rate of
            ' 0.1.
            TasaP = OBJ_ARETp.ISPT / BaseGravable_MensualP
            Dim IngGrav86 As Double = CONCEPTOS("PGR3").Total
            ' At that rate, a PGR3 total of 2000 puts 200 into 51C.
            Dim Valor As Double = IngGrav86 * TasaP
            CONCEPTOS("51C").Total = Valor
        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


End Class
