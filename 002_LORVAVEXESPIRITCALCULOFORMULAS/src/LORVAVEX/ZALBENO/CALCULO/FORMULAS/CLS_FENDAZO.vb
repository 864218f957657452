' Computes individual payroll concepts for one worker and one period. Each public method reads and
' writes entries of a concept collection keyed by code strings such as "45", "51" or "PGR1". Most
' methods let a captured Cap1, Cap2 or Cap3 replace the computed Total, and the first nonzero one
' wins. Several methods read totals that others produce: the tax methods read PGR1, which the
' net-salary adjustment adds concept 50 into, and the rule-86 methods read exempt companions such
' as EX30. Callers must therefore run them in an order that fills those totals first. Each method
' catches its own errors and shows them in a message box, leaving any totals already written in
' place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

#Region "DIVISION"

    ''' <summary>
    ''' Changes concept 44A only when it is flagged as captured. Total becomes the first nonzero of
    ''' Cap1, Cap2 and Cap3, or 0 when all three are zero. An uncaptured 44A keeps whatever Total it
    ''' already had.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("44A")
            With concepto
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' Any exception, such as a code missing from the collection, is shown with the method
            ' name and then swallowed, so the caller continues with the next concept.
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values take precedence exactly as for 44A. Otherwise Total is derived from concept
    ''' 54's annual accumulation less half of concept 71's current Total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("43")
            With concepto
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds tighter than subtraction, so only 71 is halved. With 54
                    ' accumulated at 10,000 and 71 at 2,000, Total is 10,000 - 1,000 = 9,000.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as p_43 applied to concept 43A, including the identical formula from 54 and 71.
    ''' When neither is captured, both liquidation concepts receive the same amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("43A")
            With concepto
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region


#Region "PERCEPCIONES"
    ''' <summary>
    ''' Computes the voucher amount for concept 45 and mirrors it into 49. It then splits 45 into
    ''' exempt and taxable parts, with the exempt part capped at minimum wage times days.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim concepto As CLS_CONCEPTO
        Dim sueldoMin, Sueldo As Double
        Dim exento As Double
        Dim TopeExento As Double
        Dim ValesParam As Double
        Dim ValesExtras As Double
        Dim rows() As System.Data.DataRow
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim dblDias As Double
        Try
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                ' The days for the exemption cap are the DVIG, DVAC and SEPD totals added
                ' together, so those concepts must already be computed.
                dblDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                ' This 30-day rounded cap is replaced below whenever 45 is nonzero, and it is not
                ' read anywhere else in this method.
                sueldoMin = GetSalarioMinimo_(Trabajador, Periodo)
                TopeExento = sueldoMin * 30
                TopeExento = Math.Round(TopeExento, 0)
                ValesParam = 0
                'aquí se altero validando el capturado para que en el periodo q quieran se pueda capturar en el sueldo ... 07JUN2019

                If (.Item("45").Capturado) Then
                    ' A captured 45 takes its amount straight from Cap1, bypassing both the
                    ' extra-data lookup and the period filtering.
                    ValesParam = .Item("45").Cap1
                Else
                    ' Looks up the worker in the global extra-data table, doubling single quotes
                    ' in the key so it stays a valid Select string literal. Only the first
                    ' matching row is used, and a DBNull voucher value counts as 0.
                    rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim.Replace("'", "''") & "'")
                    If rows.Length > 0 Then
                        ValesExtras = IIf(IsDBNull(rows(0)("vales_despensa")) = False, rows(0)("vales_despensa"), 0)
                    End If
                    'cados 30 vales que su sueldo sea quincenal
                    If Mid(Periodo.Categoria, 1, 1) = "Q" Then ValesParam = ValesExtras
                    ' Periods whose category starts with Q always receive the looked-up amount.
                    ' Periods starting with S receive it only when the period key appears in the
                    ' fixed list; InStr returns the match position, so any nonzero position counts
                    ' as a hit. Every other category leaves ValesParam at 0.
                    If Mid(Periodo.Categoria, 1, 1) = "S" Then


                        If InStr("11504,11506,11508,11510,11512,11515,11517,11519,11521,11523,11526,11528,11530,11532,11534,11537,11539,11541,11543,11545,11547,11550,11552,", Periodo.Clave.Trim) Then
                            ValesParam = ValesExtras
                        End If


                    End If

                End If
                ' 49 receives the same amount as 45, including 0 when no vouchers apply,
                ' overwriting any earlier totals of both.
                .Item("45").Total = ValesParam
                .Item("49").Total = ValesParam

                'validamos si se calcula su proporcionanalidad
                If (.Item("45").Total <> 0) Then
                    ' Example: a minimum wage of 200 over 15 days gives a cap of 3,000. Vouchers
                    ' of 3,500 yield Exento and EX49 of 3,000 and Gravado 500, while vouchers of
                    ' 2,000 are fully exempt with Gravado 0. When 45 is zero, Exento, Gravado and
                    ' EX49 are left untouched.
                    TopeExento = sueldoMin * dblDias
                    exento = IIf(.Item("45").Total <= TopeExento, .Item("45").Total, TopeExento)
                    .Item("EX49").Total = exento
                    .Item("45").Exento = exento
                    ' Exento was just capped at TopeExento, so Gravado holds any excess here.
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is nonzero. Cap1 is multiplied by 40% of the
    ''' daily salary, Cap2 by the full daily salary, and Cap3 is used as a direct amount. For
    ''' example, a daily salary of 500 with Cap1 of 3 gives 600. With nothing captured, Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap Then
                If Conceptos("46").Cap1 <> 0 Then
                    Conceptos("46").Total = Trabajador.SueldoDiario * 0.4 * Conceptos("46").Cap1
                ElseIf Conceptos("46").Cap2 <> 0 Then
                    Conceptos("46").Total = Trabajador.SueldoDiario * Conceptos("46").Cap2
                ElseIf Conceptos("46").Cap3 <> 0 Then
                    Conceptos("46").Total = Conceptos("46").Cap3
                End If
                ' A parameter value of exactly 1 makes the whole total taxable; any other nonzero
                ' value makes it fully exempt.
                Conceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, Conceptos("46").Total)
                Conceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, Conceptos("46").Total, 0)

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 50 from the first nonzero capture and adds it into the running PGR1 total. PGR1
    ''' must therefore already hold its base before this runs, and a second call would add 50 again.
    ''' All of concept 50 is treated as taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Dias As Double
            Dim Ausencias As Double
            Dim Incapacidad As Double
            Dim Retardos As Double
            Dim TotalDias As Double
            Dim ValesNormales As Double
            Dim PremioPuntualidad As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            With Conceptos
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                With .Item("PGR1")
                    ' Conceptos is named explicitly because inside this inner With block the
                    ' leading dot refers to PGR1.
                    .Total = .Total + Conceptos("50").Total
                End With

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <remarks>Lo calcula mandando a traer 
    ''' el imgreso  independiente </remarks>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CALCULO ANTERIOR [PTU] El Total de PTU se calcula * el calculado de ISR/INGRESO 

        Dim Reglamento As Double
        ' Applies rule 86 to concept 31. The taxable part of 31 is turned into a monthly average
        ' (divided by 365, times 30.4) and added to a month of daily salary. The extra tax this
        ' causes, taken as a rate of that average, is applied to the whole taxable 31 and written
        ' to 51B.
        Dim ImpReg86 As Double
        Dim DiasMes As Integer
        Dim SUELDO_NORMAL As Double
        Dim SUELDO_PTU As Double
        Dim ConceptoPTU As Double
        Dim IngresoPromedio, PorcentajeISR, ImpPorPtu As Double
        Dim Calculo113a As New CLS_IMPUESTOS
        Dim Calculo113Argumentado As New CLS_IMPUESTOS
        Dim NuevoCalculo_sin_PTU As New CLS_IMPUESTOS
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS
            ' The month length comes from the period's start date, so the salary base covers 28 to
            ' 31 days, while the PTU average always uses 30.4.
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SUELDO_NORMAL = mTRABAJADOR.SueldoDiario * DiasMes

            ' The tax on salary alone is the baseline whose ISPT is subtracted below.
            Calculo113a.CalculoReglamento113_(SUELDO_NORMAL)


            With Conceptos
                If .item("31").Reglamento = 86 Then

                    ConceptoPTU = .item("31").Total - .Item("EX31").Total
                    'INGRESO PROMEDIO
                    IngresoPromedio = ConceptoPTU / 365 * 30.4
                    ' Example: a taxable 31 of 36,500 gives an average of 100 × 30.4 = 3,040. If
                    ' ISPT rises by 304 when that is added, the rate is 0.10 and 51B becomes
                    ' 3,650.
                    SUELDO_PTU = SUELDO_NORMAL + IngresoPromedio
                    Calculo113Argumentado.CalculoReglamento113_(SUELDO_PTU)
                    'PorcentajeISR

                    ImpPorPtu = Calculo113Argumentado.ISPT - Calculo113a.ISPT
                    ' A zero average avoids dividing by zero and sets the result to 0.
                    If IngresoPromedio <> 0 Then
                        PorcentajeISR = ImpPorPtu / IngresoPromedio
                        Reglamento = ConceptoPTU * PorcentajeISR
                    Else
                        Reglamento = 0
                    End If

                Else
                    Reglamento = 0
                End If
                ' 51B is overwritten on every path that reaches here, including 0 when concept 31
                ' is not under rule 86.
                .item("51B").Total = Reglamento
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <remarks>'DESCTO. I.S.R.</remarks>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes monthly-averaged income tax. Taxable income PGR1 is divided by the days counted
        ' and scaled by 30.4166 to a monthly base; after the month's first period, this includes
        ' month-to-date income and days. The base is looked up in table 113 for IMP1 and table 115
        ' for CRED, then prorated back to the days. What earlier periods of the month already
        ' recorded is subtracted, and the net lands in 51 when positive or in 51A otherwise.
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim DiasVigente As Double
            Dim DiasAcumulados As Double
            Dim Renglon As Double
            Dim TotalISR As Double
            Dim IsptInf As Double
            Dim Renglon2 As Double
            Dim TotalIsr2 As Double
            Dim DiasAgui As Double
            Dim TablaISR As CLS_TABLAS_IMPUESTOS
            Dim TablaSISR As CLS_TABLAS_IMPUESTOS
            Dim TablaISRSemestral As CLS_TABLAS_IMPUESTOS
            Dim Base As Double
            Dim NuevaBase As Double
            Dim Cuota As Double
            Dim Porcentaje As Double

            Dim Diferencia As Double
            Dim PagoReal As Double
            Dim SubsidioR As Double
            Dim Retardos As Double

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            ' Manuales lives outside this method, and assigning it here is what makes the monthly
            ' accumulations read below come from mANUALES.
            Manuales = mANUALES

            ' Current days add DPEND, not the SEPD used by the voucher method.
            DiasVigente = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("DPEND").Total
            DiasAcumulados = Manuales("DVIG").AcumuladoMensual + Manuales("DPEND").AcumuladoMensual + Manuales("DVAC").AcumuladoMensual
            ' The first period of a month uses only current figures. Later periods use
            ' month-to-date income and days, so the tax is recomputed over the whole month so far.
            If Periodo.IsMesInicio Then
                If DiasVigente > 0 Then
                    Renglon = (Conceptos("PGR1").Total / DiasVigente) * 30.4166
                Else
                    Renglon = 0
                End If
            Else
                Renglon = Conceptos("PGR1").Total + Manuales("PGR1").AcumuladoMensual
                If DiasVigente + DiasAcumulados <> 0 Then
                    Renglon = Renglon / (DiasVigente + DiasAcumulados)
                    ' Example: current PGR1 of 4,000 plus 4,000 accumulated, over 7 + 8 days,
                    ' gives 8,000 / 15 × 30.4166 ≈ 16,222 as the monthly base.
                    Renglon = (Renglon) * 30.4166
                Else
                    Renglon = 0
                End If
            End If
            ' A captured PGR1 replaces the total and recomputes the base from current days only.
            ' This discards the accumulated figures even outside the first period.
            If Conceptos("PGR1").Cap1 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                If DiasVigente > 0 Then Renglon = (Conceptos("PGR1").Total / DiasVigente) * 30.4166 Else Renglon = 0
            ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                If DiasVigente > 0 Then Renglon = (Conceptos("PGR1").Total / DiasVigente) * 30.4166 Else Renglon = 0
            ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                If DiasVigente > 0 Then Renglon = (Conceptos("PGR1").Total / DiasVigente) * 30.4166 Else Renglon = 0
            End If




            TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Renglon)
            TablaSISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Renglon)
            TablaISRSemestral = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Renglon)

            Base = TablaISR.LimiteInferior
            Cuota = TablaISR.CuotaFija
            Porcentaje = TablaISR.Excedente / 100
            ' Tax is the row's fixed fee plus its rate on the excess over the row's lower limit.
            ' Base 16,222 in a row with limit 10,000, fee 800 and 20% gives 800 + 1,244.4 =
            ' 2,044.4.
            TotalISR = ((Renglon - Base) * Porcentaje) + Cuota
            If Periodo.IsMesInicio Then
                Conceptos("IMP1").Total = (TotalISR / 30.4166) * DiasVigente
            Else
                ' The monthly tax is prorated over all days of the month so far, and the IMP1
                ' accumulated this month is subtracted, leaving this period's share. Continuing
                ' the example, 2,044.4 / 30.4166 × 15 ≈ 1,008.2, and with 500 recorded earlier
                ' about 508 remains.
                Conceptos("IMP1").Total = (TotalISR / 30.4166) * (DiasVigente + DiasAcumulados) - Manuales("IMP1").AcumuladoMensual
            End If
            ' Unlike PGR1, IMP1 overrides apply only when the concept is flagged as captured.
            If Conceptos("IMP1").Capturado Then
                If Conceptos("IMP1").Cap1 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                ElseIf Conceptos("IMP1").Cap2 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
                ElseIf Conceptos("IMP1").Cap3 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
                End If
            End If
            ' Both subsidy concepts are reset here so no earlier value survives; this method never
            ' fills them.
            Conceptos("SUBS").Total = 0
            Conceptos("SUBN").Total = 0

            ' The credit takes only the fixed fee of the table-115 row for the same monthly base.
            ' It is prorated and reduced by the month's earlier CRED in the same way as IMP1.
            Cuota = TablaISRSemestral.CuotaFija
            If Periodo.IsMesInicio Then
                Conceptos("CRED").Total = (Cuota / 30.4166) * DiasVigente
            Else
                Conceptos("CRED").Total = (Cuota / 30.4166) * (DiasVigente + DiasAcumulados) - Manuales("CRED").AcumuladoMensual
            End If

            ' CRED captures apply without checking the Capturado flag.
            If Conceptos("CRED").Cap1 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            ElseIf Conceptos("CRED").Cap2 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap2
            ElseIf Conceptos("CRED").Cap3 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap3
            End If


            IsptInf = Conceptos("IMP1").Total - Conceptos("CRED").Total


            ' A positive net goes to 51. Zero or a negative net goes to 51A with its sign kept, so
            ' 51A holds zero or a negative amount.
            If IsptInf > 0 Then
                Conceptos("51").Total = IsptInf
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = IsptInf
            End If

            ' A captured 51 replaces the computed tax but does not clear 51A. 51A captures below
            ' apply even without its flag.
            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
            End If
            If Conceptos("51A").Cap1 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
            ElseIf Conceptos("51A").Cap2 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap2
            ElseIf Conceptos("51A").Cap3 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alternative tax calculation that passes PGR1, unscaled, to the period's named table for both
    ''' tax and subsidy. It does no day averaging and no month accumulation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR1, ISR, SUBSIDIO As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Diferencia As Double
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            PGR1 = Conceptos("PGR1").Total
            ISR = 0
            SUBSIDIO = 0
            ' Zero or negative PGR1 skips the lookups, so IMP1 and CRED are set to 0.
            If PGR1 > 0 Then
                ISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If
            Conceptos("IMP1").Total = ISR
            Conceptos("CRED").Total = SUBSIDIO
            Diferencia = Conceptos("IMP1").Total - Conceptos("CRED").Total
            If Diferencia > 0 Then
                Conceptos("51").Total = Diferencia
                Conceptos("51A").Total = 0
            ElseIf Diferencia < 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = Diferencia
            End If
            ' A capture of 51 clears 51A, and a capture of 51A clears 51. If both are flagged, 51A
            ' is processed last, so 51 ends at 0 and 51A holds its capture.
            If Conceptos("51").Capturado Then
                Conceptos("51A").Total = 0
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
            End If
            If Conceptos("51A").Capturado Then
                Conceptos("51").Total = 0
                If Conceptos("51A").Cap1 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap1
                ElseIf Conceptos("51A").Cap2 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap2
                ElseIf Conceptos("51A").Cap3 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rule-86 tax for PTU concept 30 and extraordinary PTU concept 21, summed into 51B. Unlike the
    ''' concept-31 variant, it uses a fixed 30-day month for both the salary base and the average.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Reglamento As Double
        Dim Reglamento1 As Double
        Dim Reglamento2 As Double
        Dim DiasMes As Integer
        Dim BaseGravada As Double
        Dim BaseGravada1 As Double
        Dim BaseGravada2 As Double
        Dim ConceptoPTU As Double
        Dim ConceptoPTU2 As Double
        Dim PorcentajeISR As Double
        Dim PorcentajeISR2 As Double
        Dim ImpRegla As Double
        Dim ImpRegla2 As Double
        Dim BaseTotal As Double
        Dim BaseTotal2 As Double
        Dim Calculo113Argumentado As New CLS_IMPUESTOS
        Dim Calculo113Argumentado2 As New CLS_IMPUESTOS
        Dim NuevoCalculo_sin_PTU As New CLS_IMPUESTOS
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try

            Conceptos = mCONCEPTOS
            'INGRESO INDEPENDIENTE
            DiasMes = 30
            BaseGravada = mTRABAJADOR.SueldoDiario * DiasMes
            NuevoCalculo_sin_PTU.CalculoReglamento113_(BaseGravada)

            With Conceptos
                'PTU
                If .item("30").Reglamento = 86 Then
                    ' A captured 51B or 51D supplies the amount for concept 30 from Cap1 instead
                    ' of computing it, with 51B checked first.
                    If .Item("51B").Capturado Then
                        Reglamento1 = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        Reglamento1 = .Item("51D").Cap1
                    Else
                        ConceptoPTU = .item("30").Total - .Item("EX30").Total
                        'INGRESO PROMEDIO
                        PorcentajeISR = (ConceptoPTU / 365 * DiasMes)
                        BaseTotal = BaseGravada + PorcentajeISR
                        Calculo113Argumentado.CalculoReglamento113_(BaseTotal)
                        ImpRegla = Calculo113Argumentado.ISPT - NuevoCalculo_sin_PTU.ISPT
                        'PorcentajeISR
                        If PorcentajeISR <> 0 Then
                            PorcentajeISR = ImpRegla / PorcentajeISR
                            Reglamento1 = ConceptoPTU * PorcentajeISR
                        Else
                            Reglamento1 = 0
                        End If
                    End If
                Else
                    Reglamento1 = 0
                End If

                'PTU  extraordinario
                If .item("21").Reglamento = 86 Then
                    ' Concept 21 follows the same steps with its own exempt part EX21 and has no
                    ' capture override.
                    ConceptoPTU2 = .item("21").Total - .Item("EX21").Total
                    'INGRESO PROMEDIO
                    PorcentajeISR2 = (ConceptoPTU2 / 365 * DiasMes)
                    BaseTotal2 = BaseGravada + PorcentajeISR2
                    Calculo113Argumentado2.CalculoReglamento113_(BaseTotal2)
                    ImpRegla2 = Calculo113Argumentado2.ISPT - NuevoCalculo_sin_PTU.ISPT
                    'PorcentajeISR
                    If PorcentajeISR2 <> 0 Then
                        PorcentajeISR2 = ImpRegla2 / PorcentajeISR2
                        Reglamento2 = ConceptoPTU2 * PorcentajeISR2
                    Else
                        Reglamento2 = 0
                    End If
                Else
                    Reglamento2 = 0
                End If
                ' Both parts are added, so 51B is 0 only when neither concept applies or both
                ' compute to 0.
                .item("51B").Total = Reglamento1 + Reglamento2

                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' zeroed so only the rule-86 amount in 51B remains. This must run after the
                ' regular tax methods, or a later tax run would refill them.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0

                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the effective tax rate of one month's salary, ISPT divided by daily salary times the
    ''' days in the start month, to the PGR3 total and stores the result in 51C.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'CALCULO ANTERIOR
        Dim Reglamento As Double
        Dim DiasMes As Integer
        Dim BaseGravada As Double
        Dim ConceptoVALES As Double
        Dim ImpRegla As Double = 0
        Dim Calculo113Argumentado As New CLS_IMPUESTOS
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS

            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            BaseGravada = mTRABAJADOR.SueldoDiario * DiasMes
            'INGRESO INDEPENDIENTE
            If BaseGravada > 0 Then

                ' A zero or negative salary base skips this block, so 51C keeps its previous total
                ' and no division by zero occurs. Example: a base of 15,000 with ISPT 1,500 gives
                ' a rate of 0.10, and PGR3 of 2,000 yields 200.
                Calculo113Argumentado.CalculoReglamento113_(BaseGravada)
                ImpRegla = Calculo113Argumentado.ISPT / BaseGravada
                ConceptoVALES = Conceptos("PGR3").Total
                Reglamento = ConceptoVALES * ImpRegla

                Conceptos("51C").Total = Reglamento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 51D changes. With Cap3 zero, Total is Cap1; any nonzero Cap3 sets Total to
    ''' 0.01 regardless of the other captures.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("51D")
            With concepto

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
    ''' Overrides 51B with the first nonzero capture, without checking the Capturado flag. With none
    ''' captured, the 51B computed by the rule-86 methods stays, so running this after them makes
    ''' captures take precedence.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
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

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 when Cap1 is zero. Otherwise each balance record for 51C
    ''' adds to Total either its scheduled Descuento, while the balance exceeds it, or the whole
    ''' remaining balance when it does not. What is left is stored in the concept's Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim Saldo As Double
            Dim Saldos As CLS_SALDOS
            Dim Concepto As CLS_CONCEPTO


            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A null balance collection skips this step entirely, leaving Total unchanged.
                If mSALDOS IsNot Nothing Then
                    For Each Saldos In mSALDOS
                        If Saldos.ClaveConcepto = "51C" Then
                            Saldo = Saldos.Saldo - Saldos.Descuento
                            Concepto = mCONCEPTOS("51C")
                            ' Example: a balance of 1,000 with a discount of 300 adds 300 and
                            ' leaves 700; a balance of 200 with a discount of 300 adds 200 and
                            ' leaves 0. Total accumulates with +=, and with several 51C records
                            ' Saldo ends with the last record's remainder.
                            Concepto.Total += IIf(Saldo > 0, Saldos.Descuento, Saldos.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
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
End Namespace
