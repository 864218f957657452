' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' shared concept collection addressed by string keys such as "45", "PGR1", "51" and "51B". Every
' result lives in those concept objects, and none of the functions returns a value. Many entries
' follow one override rule: when capture values exist, the first nonzero of Cap1, Cap2 and Cap3
' replaces the computed Total. Several perceptions add their taxable part into PGR1 and EXEN,
' which d_51_ISPT_ and d_51_ISPT_SegunTabla later read, so those perceptions need to run first for
' their amounts to count. The rule-86 and rule-79 routines write tax adjustments into 51B and 51C
' by comparing the tax on a simulated monthly base. Any exception is caught and shown in a message
' box, and totals already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports MINETRA
Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Gives 44A its captured amount: the first nonzero of Cap1, Cap2 and Cap3, or zero when all
    ''' three are zero. When 44A is not marked captured, its Total is left as it was.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C_CONCEPTO As CLS_CONCEPTO
            C_CONCEPTO = mCONCEPTOS.Item("44A")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2
                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else
                    C_CONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same captured rule as 44A; otherwise the total is derived from the year's
    ''' accumulated 54 and the current 71.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C_CONCEPTO As CLS_CONCEPTO
            C_CONCEPTO = mCONCEPTOS.Item("43")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2
                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else
                    C_CONCEPTO.Total = 0
                End If
            Else
                ' Example: an accumulated 54 of 1,000 for the year and a 71 total of 300 give
                ' 1,000 - 150 = 850. Because the current Total of 71 is read here, 71 has to be
                ' computed for this period beforehand.
                C_CONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same captured rule as 44A; when 43A is not captured, the total comes from the
    ''' annual accumulation of 54A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C_CONCEPTO As CLS_CONCEPTO
            C_CONCEPTO = mCONCEPTOS.Item("43A")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2
                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else
                    C_CONCEPTO.Total = 0
                End If
            Else
                ' Same settlement rule as concept 43, on the company's fund: annual 54A minus half of 71.
                C_CONCEPTO.Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 45 to a capped, rounded amount and splits it into an exempt part, stored in EX49 and
    ''' added to EXEN, and a taxable part added to PGR1. Example: a minimum of 100, a DVIG plus DVAC
    ''' of 15 and a vales_despensa of 110 give 1,650, which is capped at 1,520. The exempt limit is
    ''' 100 × 15 = 1,500, so EX49 is 1,500 and PGR1 grows by 20.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim D1 As Integer
            Dim CapTotalGlobal As Double
            Dim CapPropociona As Double
            Dim SMGDF As Double
            Dim TopeVales As Double
            Dim Acumulador As Double
            Dim ValeDespesaExento As Double
            Dim ValeDespensa As Double
            Dim dRows_DatosExtras() As DataRow
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim C_PERIODO As CLS_PERIODO
            Dim C_TRABAJADOR As CLS_TRABAJADORc
            C_PERIODO = mPERIODO
            C_TRABAJADOR = mTRABAJADOR
            C_CONCEPTOS = mCONCEPTOS
            ' D1 is declared Integer, so a fractional DVIG plus DVAC sum is rounded when stored;
            ' it later limits the exempt part.
            D1 = C_CONCEPTOS("DVIG").Total + C_CONCEPTOS("DVAC").Total
            SMGDF = GetSalarioMinimo_(C_TRABAJADOR, C_PERIODO)
            ' The cap is 15.2 times the minimum value, rounded to a whole number with Math.Round's
            ' default round-half-to-even.
            TopeVales = SMGDF * 15.2
            TopeVales = Math.Round(TopeVales, 0)

            Acumulador = 0
            ' A captured 45 uses Cap1 exactly as entered; Cap2 and Cap3 are not read here.
            If C_CONCEPTOS("45").Capturado Then
                CapTotalGlobal = C_CONCEPTOS("45").Cap1
            Else
                ' Single quotes in the key are doubled so the DataTable.Select filter stays a
                ' valid string literal. Only the first matching row is used, and when no row
                ' matches, the amount stays zero.
                dRows_DatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & C_TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                If dRows_DatosExtras.Length > 0 Then
                    ' A null vales_despensa column counts as zero; the value is then multiplied by
                    ' the DVIG plus DVAC totals.
                    Acumulador = IIf(Not IsDBNull(dRows_DatosExtras(0).Item("vales_despensa")), dRows_DatosExtras(0).Item("vales_despensa"), 0)
                    Acumulador = Acumulador * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)
                End If
                CapTotalGlobal = Acumulador
            End If
            ' The cap applies to both captured and derived amounts.
            If CapTotalGlobal > TopeVales Then CapTotalGlobal = TopeVales

            ' Rounds to whole units, with the half case going down: 1,520.6 becomes 1,521, but
            ' 1,520.5 becomes 1,520. The Double is converted to Decimal for Truncate.
            If (CapTotalGlobal - Decimal.Truncate(CapTotalGlobal)) > 0.5 Then
                CapTotalGlobal = Decimal.Truncate(CapTotalGlobal) + 1
            Else
                CapTotalGlobal = Decimal.Truncate(CapTotalGlobal)
            End If
            C_CONCEPTOS("45").Total = CapTotalGlobal
            CapPropociona = SMGDF * D1
            ' The exempt part is the smaller of 45 and the minimum times D1; everything above it
            ' becomes taxable.
            ValeDespesaExento = IIf(C_CONCEPTOS("45").Total <= CapPropociona, C_CONCEPTOS("45").Total, CapPropociona)
            C_CONCEPTOS("EX49").Total = ValeDespesaExento
            ' EXEN and PGR1 are accumulated with +=, so running this twice in one period adds the
            ' amounts again.
            C_CONCEPTOS("EXEN").Total += C_CONCEPTOS("EX49").Total
            C_CONCEPTOS("PGR1").Total += (C_CONCEPTOS("45").Total - C_CONCEPTOS("EX49").Total)
            C_CONCEPTOS("49").Exento = ValeDespesaExento
            C_CONCEPTOS("49").Gravado = C_CONCEPTOS("49").Total - C_CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is multiplied by 40 percent of SueldoDiario; for example, a SueldoDiario of 500 and a
    ''' Cap1 of 3 give 600. Cap2 or Cap3 is taken as a direct amount. When all three are zero, Total
    ''' keeps its prior value and is still added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim C_TRABAJADOR As CLS_TRABAJADORc
            C_CONCEPTOS = mCONCEPTOS
            C_TRABAJADOR = mTRABAJADOR
            If C_CONCEPTOS("46").Cap1 <> 0 Then
                C_CONCEPTOS("46").Total = C_TRABAJADOR.SueldoDiario * 0.4 * C_CONCEPTOS("46").Cap1
            ElseIf C_CONCEPTOS("46").Cap2 <> 0 Then
                C_CONCEPTOS("46").Total = C_CONCEPTOS("46").Cap2
            ElseIf C_CONCEPTOS("46").Cap3 <> 0 Then
                C_CONCEPTOS("46").Total = C_CONCEPTOS("46").Cap3
            End If
            C_CONCEPTOS("PGR1").Total += C_CONCEPTOS("46").Total
            C_CONCEPTOS("46").Exento = 0
            ' The whole amount counts as taxable: Exento is forced to zero, so Gravado equals
            ' Total.
            C_CONCEPTOS("46").Gravado = C_CONCEPTOS("46").Total - C_CONCEPTOS("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes 50 from the first nonzero capture and adds the whole amount to PGR1 as fully taxable.
    ''' With no capture, the prior Total is added unchanged.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Temp_Dot_Diario As Double
            Dim Dot_Diario As Double
            Dim Dif_Total As Double
            Dim D2 As Integer
            Dim Dot_Calculado As Double
            Dim Prima_Dominical As Double
            Dim Porcentaje_Dominical As Double
            Dim C_Fact_Integ As Double
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ValorDiasFaltantes As Double
            C_CONCEPTOS = mCONCEPTOS
            If C_CONCEPTOS("50").Cap1 <> 0 Then
                C_CONCEPTOS("50").Total = C_CONCEPTOS("50").Cap1
            ElseIf C_CONCEPTOS("50").Cap2 <> 0 Then
                C_CONCEPTOS("50").Total = C_CONCEPTOS("50").Cap2
            ElseIf C_CONCEPTOS("50").Cap3 <> 0 Then
                C_CONCEPTOS("50").Total = C_CONCEPTOS("50").Cap3
            End If
            C_CONCEPTOS("PGR1").Total += C_CONCEPTOS("50").Total
            C_CONCEPTOS("50").Exento = 0
            C_CONCEPTOS("50").Gravado = C_CONCEPTOS("50").Total - C_CONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the extra tax caused by the taxable part of 31. It taxes a monthly base with and
    ''' without a spread share of that amount and writes the result to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim D1 As Double
            Dim Pagar As Double
            Dim JCalc As New CLS_IMPUESTOS
            Dim JCalcSimulado As New CLS_IMPUESTOS
            Dim JCalcDiff As New CLS_IMPUESTOS
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Rdiario_Calc As Double
            Dim Pagar_Calc As Double
            Dim ISPT_Simulado_Pagar As Double
            Dim ISPT_Calculo As Double
            Dim D2_Calculo As Integer
            Dim Proporcion As Double
            Dim Sueldo_Simulado As Double
            Dim Diff_mensual_ISPT As Double
            Dim Diff_Entre_Sueldo As Double
            Dim Proporcional_Pagar As Double

            C_CONCEPTOS = mCONCEPTOS
            ' The base is SueldoDiario times the number of days in the month where the period
            ' starts; for example, 500 × 31 = 15,500.
            D2_Calculo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Rdiario_Calc = mTRABAJADOR.SueldoDiario * D2_Calculo

            ' CalculoReglamento113_ leaves its result in the instance's ISPT, so a separate
            ' instance handles the simulated base and both figures survive.
            JCalc.CalculoReglamento113_(Rdiario_Calc)

            If C_CONCEPTOS("31").Reglamento = 86 Then
                Pagar = C_CONCEPTOS("31").Total - C_CONCEPTOS("EX31").Total
                ' Example: a taxable amount of 3,650 gives 3,650 / 365 × 30.4 = 304 added to the
                ' base. If the tax rises by 60.8, the rate is 0.2 and 51B becomes 3,650 × 0.2 =
                ' 730.
                Pagar_Calc = (Pagar / 365) * 30.4
                Sueldo_Simulado = Rdiario_Calc + Pagar_Calc
                JCalcSimulado.CalculoReglamento113_(Sueldo_Simulado)
                Diff_mensual_ISPT = JCalcSimulado.ISPT - JCalc.ISPT
                ' A zero spread amount would make the division below divide by zero, so the result
                ' is set to zero instead.
                If Pagar_Calc <> 0 Then
                    Diff_Entre_Sueldo = (Diff_mensual_ISPT) / Pagar_Calc
                    Proporcional_Pagar = (Pagar) * Diff_Entre_Sueldo
                Else
                    Proporcional_Pagar = 0
                End If
            Else
                Proporcional_Pagar = 0
            End If
            ' 51B is overwritten on every call, and set to zero when 31 is not under rule 86.
            C_CONCEPTOS("51B").Total = Proporcional_Pagar
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's tax in IMP1 and its credit in CRED, then stores the net in 51 when it
    ''' is positive or in 51A when it is zero or negative. To do so, it turns the accumulated PGR1
    ''' into a monthly figure, taxes that figure with tables 113 and 115, and prorates the result
    ''' back to the days counted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'recibimos los parametros de la opcion
            Dim PGR1 As Double 'dias gravado calculado
            Dim r_12 As Double 'Dias acumulados
            Dim acum As Double 'Dias laborados
            Dim diff As Double
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim A_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Impuesto_mensual As Double
            Dim Limite_Inf As Double
            Dim Cuota_Fija As Double
            Dim Ex_Lim_Inf As Double
            Dim Subsidio_mensual As Double
            Dim ISPT As Double
            Dim C_Indexado As Double
            Dim r_AC_12 As Double 'Dias acumulados
            Dim D_AC_9 As DataTable
            Dim C_TablaImpuestosMensuales As CLS_TABLAS_IMPUESTOS
            Dim C_TablaGeneralMensual As CLS_TABLAS_IMPUESTOS
            Dim C_TablaSubsidiosMensuales As CLS_TABLAS_IMPUESTOS
            Dim C_PERIODO As CLS_PERIODO
            Dim P_MENSUAL As Double
            Dim C_TRABAJADOR As CLS_TRABAJADORc

            C_TRABAJADOR = mTRABAJADOR
            C_CONCEPTOS = mCONCEPTOS
            C_PERIODO = mPERIODO
            A_CONCEPTOS = mANUALES

            ' acum is this period's DVIG, DVAC and DPEND; r_12 is the same counts already
            ' accumulated in the month, read from mANUALES.
            acum = C_CONCEPTOS("DVIG").Total + C_CONCEPTOS("DVAC").Total + C_CONCEPTOS("DPEND").Total
            r_12 = A_CONCEPTOS("DVIG").AcumuladoMensual + A_CONCEPTOS("DPEND").AcumuladoMensual + A_CONCEPTOS("DVAC").AcumuladoMensual

            ' In the month's first period, only this period counts: a PGR1 total of 5,000 over 15
            ' gives 5,000 / 15 × 30.4166 ≈ 10,138.9. Later periods combine current and accumulated
            ' amounts and counts, so the monthly figure covers the whole month so far. A zero
            ' count gives zero.
            If C_PERIODO.IsMesInicio Then
                If acum > 0 Then
                    PGR1 = C_CONCEPTOS("PGR1").Total / acum * 30.4166
                Else
                    PGR1 = 0
                End If
            Else
                PGR1 = C_CONCEPTOS("PGR1").Total + A_CONCEPTOS("PGR1").AcumuladoMensual
                If (acum + r_12) <> 0 Then
                    PGR1 = PGR1 / (acum + r_12)
                    PGR1 = PGR1 * 30.4166
                Else
                    PGR1 = 0
                End If
            End If

            ' A nonzero capture replaces the PGR1 Total, and the monthly figure is then recomputed
            ' from this period's acum only, even in later periods. Capturado is not checked here.
            If C_CONCEPTOS("PGR1").Cap1 <> 0 Then
                C_CONCEPTOS("PGR1").Total = C_CONCEPTOS("PGR1").Cap1
                If acum > 0 Then PGR1 = C_CONCEPTOS("PGR1").Total / acum * 30.4166 Else PGR1 = 0
            ElseIf C_CONCEPTOS("PGR1").Cap2 <> 0 Then
                C_CONCEPTOS("PGR1").Total = C_CONCEPTOS("PGR1").Cap2
                If acum > 0 Then PGR1 = C_CONCEPTOS("PGR1").Total / acum * 30.4166 Else PGR1 = 0
            ElseIf C_CONCEPTOS("PGR1").Cap3 <> 0 Then
                C_CONCEPTOS("PGR1").Total = C_CONCEPTOS("PGR1").Cap3
                If acum > 0 Then PGR1 = C_CONCEPTOS("PGR1").Total / acum * 30.4166 Else PGR1 = 0
            End If

            C_TablaImpuestosMensuales = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            C_TablaGeneralMensual = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            C_TablaSubsidiosMensuales = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)
            Limite_Inf = C_TablaImpuestosMensuales.LimiteInferior
            Cuota_Fija = C_TablaImpuestosMensuales.CuotaFija
            C_Indexado = (C_TablaImpuestosMensuales.Excedente) / 100

            ' Table 113 supplies the lower limit, fixed fee and percentage. For example, a monthly
            ' 10,000 with a limit of 8,000, 10 percent and a fee of 700 gives 2,000 × 0.1 + 700 =
            ' 900.
            Impuesto_mensual = ((PGR1 - Limite_Inf) * C_Indexado) + Cuota_Fija

            ' Prorates the monthly tax to the days counted; in later periods it charges for all
            ' days so far and subtracts the IMP1 already accumulated. Example: 912.5 over 30.4166
            ' is about 30 per day, so 15 + 15 days with 440 already charged leave about 460 for
            ' this period.
            If C_PERIODO.IsMesInicio Then
                C_CONCEPTOS("IMP1").Total = (Impuesto_mensual / (30.4166)) * acum
            Else
                C_CONCEPTOS("IMP1").Total = (Impuesto_mensual / (30.4166)) * (acum + r_12) - (A_CONCEPTOS("IMP1").AcumuladoMensual)
            End If

            If C_CONCEPTOS("IMP1").Capturado Then
                If C_CONCEPTOS("IMP1").Cap1 <> 0 Then
                    C_CONCEPTOS("IMP1").Total = C_CONCEPTOS("IMP1").Cap1
                ElseIf C_CONCEPTOS("IMP1").Cap2 <> 0 Then
                    C_CONCEPTOS("IMP1").Total = C_CONCEPTOS("IMP1").Cap2
                ElseIf C_CONCEPTOS("IMP1").Cap3 <> 0 Then
                    C_CONCEPTOS("IMP1").Total = C_CONCEPTOS("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are cleared on every run.
            C_CONCEPTOS("SUBS").Total = 0
            C_CONCEPTOS("SUBN").Total = 0

            ' The subsidy is the fixed fee of table 115, prorated the same way as the tax.
            Subsidio_mensual = C_TablaSubsidiosMensuales.CuotaFija

            If C_PERIODO.IsMesInicio Then
                C_CONCEPTOS("CRED").Total = (Subsidio_mensual / (30.4166)) * acum
            Else
                C_CONCEPTOS("CRED").Total = (Subsidio_mensual / (30.4166)) * (acum + r_12) - A_CONCEPTOS("CRED").AcumuladoMensual
            End If
            ' CRED captures apply whenever a Cap is nonzero; Capturado is not checked.
            If C_CONCEPTOS("CRED").Cap1 <> 0 Then
                C_CONCEPTOS("CRED").Total = C_CONCEPTOS("CRED").Cap1
            ElseIf C_CONCEPTOS("CRED").Cap2 <> 0 Then
                C_CONCEPTOS("CRED").Total = C_CONCEPTOS("CRED").Cap2
            ElseIf C_CONCEPTOS("CRED").Cap3 <> 0 Then
                C_CONCEPTOS("CRED").Total = C_CONCEPTOS("CRED").Cap3
            End If

            'Resta los creditos ajustados
            ISPT = C_CONCEPTOS("IMP1").Total - C_CONCEPTOS("CRED").Total

            'se obtiene la diferencia si la diferencia es positiva es ISPT Descontado Normal
            'si es negativo es Credito negativo y se agrega a la columna de ajustes
            If ISPT > 0 Then
                C_CONCEPTOS("51").Total = ISPT
                C_CONCEPTOS("51A").Total = 0
            Else
                C_CONCEPTOS("51").Total = 0
                C_CONCEPTOS("51A").Total = ISPT
            End If

            ' A 51 capture applies only when 51 is marked captured, and it does not touch 51A. The
            ' 51A block below applies whenever a Cap is nonzero.
            If C_CONCEPTOS("51").Capturado Then
                If C_CONCEPTOS("51").Cap1 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap1
                ElseIf C_CONCEPTOS("51").Cap2 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap2
                ElseIf C_CONCEPTOS("51").Cap3 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap3
                End If
            End If

            If C_CONCEPTOS("51A").Cap1 <> 0 Then
                C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap1
            ElseIf C_CONCEPTOS("51A").Cap2 <> 0 Then
                C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap2
            ElseIf C_CONCEPTOS("51A").Cap3 <> 0 Then
                C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes PGR1 as it stands, with no monthly conversion or prorating, using the table named by
    ''' the period's trimmed Tabla_Ispt. It then splits the net into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'recibimos los parametros de la opcion
            Dim PGR1 As Double 'dias gravado calculado
            Dim CalcSubsidio As Double
            Dim CalcImpuestoISR As Double
            Dim ISPT As Double
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim C_PERIODO As CLS_PERIODO
            Dim P_MENSUAL As Double
            Dim C_TRABAJADOR As CLS_TRABAJADORc

            C_TRABAJADOR = mTRABAJADOR
            C_CONCEPTOS = mCONCEPTOS
            C_PERIODO = mPERIODO

            PGR1 = C_CONCEPTOS("PGR1").Total

            CalcImpuestoISR = 0
            CalcSubsidio = 0

            ' A PGR1 of zero or less skips both lookups, so tax and subsidy stay at zero.
            If PGR1 > 0 Then
                CalcImpuestoISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                CalcSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If
            C_CONCEPTOS("IMP1").Total = CalcImpuestoISR
            C_CONCEPTOS("CRED").Total = CalcSubsidio

            'Obtengo la deferencia entre el ISR-Subsidio para determinar que es ISR o Credito negativo
            ISPT = C_CONCEPTOS("IMP1").Total - C_CONCEPTOS("CRED").Total
            'se obtiene la diferencia si la diferencia es positiva es ISPT Descontado Normal
            'si es negativo es Credito negativo y se agrega a la columna de ajustes
            If ISPT > 0 Then
                C_CONCEPTOS("51").Total = ISPT
                C_CONCEPTOS("51A").Total = 0
            ElseIf ISPT < 0 Then
                C_CONCEPTOS("51").Total = 0
                C_CONCEPTOS("51A").Total = ISPT
            End If

            ' When the net is exactly zero, neither 51 nor 51A is written above, so both keep
            ' their earlier values.
            If C_CONCEPTOS("51").Capturado Then
                'Si fue capturado Aseguro que sea cero 51A
                C_CONCEPTOS("51A").Total = 0
                If C_CONCEPTOS("51").Cap1 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap1
                ElseIf C_CONCEPTOS("51").Cap2 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap2
                ElseIf C_CONCEPTOS("51").Cap3 <> 0 Then
                    C_CONCEPTOS("51").Total = C_CONCEPTOS("51").Cap3
                End If
            End If

            ' If both 51 and 51A are captured, this block runs last and zeroes 51, so 51A wins.
            If C_CONCEPTOS("51A").Capturado Then
                'Si fue capturado Aseguro que sea cero 51
                C_CONCEPTOS("51").Total = 0
                If C_CONCEPTOS("51A").Cap1 <> 0 Then
                    C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap1
                ElseIf C_CONCEPTOS("51A").Cap2 <> 0 Then
                    C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap2
                ElseIf C_CONCEPTOS("51A").Cap3 <> 0 Then
                    C_CONCEPTOS("51A").Total = C_CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the extra tax from the rule-86 taxable parts of 30 and 21, each spread over
    ''' a fixed 30-day base. In special periods it also clears the regular tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim D1 As Double
            Dim D2 As Double
            Dim Pagar As Double
            Dim JCalc As New CLS_IMPUESTOS
            Dim DiasCalc As Integer
            Dim JCalcSimulado As New CLS_IMPUESTOS
            Dim JCalcDiff As New CLS_IMPUESTOS
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Rdiario_Calc As Double
            Dim Pagar_Calc As Double
            Dim ISPT_Simulado_Pagar As Double
            Dim ISPT_Calculo As Double
            Dim D2_Calculo As Integer
            Dim Proporcion As Double
            Dim Sueldo_Simulado As Double
            Dim Diff_mensual_ISPT As Double
            Dim Diff_Entre_Sueldo As Double
            Dim Proporcional_Pagar As Double
            Dim Proporcional_Pagar_31 As Double
            Dim Proporcional_Pagar_43 As Double
            Dim Proporcional_Pagar_21 As Double
            Dim D48 As Double

            C_CONCEPTOS = mCONCEPTOS

            ' The base uses a fixed 30 days, unlike the calendar month used in the PTU variant; a
            ' SueldoDiario of 500 gives 15,000.
            DiasCalc = 30
            Rdiario_Calc = mTRABAJADOR.SueldoDiario * DiasCalc


            JCalc.CalculoReglamento113_(Rdiario_Calc)

            If C_CONCEPTOS("30").Reglamento = 86 Then

                ' When 30 is under rule 86, a captured 51B, or failing that a captured 51D,
                ' supplies the part for 30 from Cap1 and skips the simulation.
                If C_CONCEPTOS("51B").Capturado Then
                    Proporcional_Pagar = C_CONCEPTOS("51B").Cap1
                ElseIf C_CONCEPTOS("51D").Capturado Then
                    Proporcional_Pagar = C_CONCEPTOS("51D").Cap1
                Else
                    Pagar = C_CONCEPTOS("30").Total - C_CONCEPTOS("EX30").Total
                    ' Example for 30: a taxable amount of 7,300 gives 7,300 / 365 × 30 = 600. If
                    ' the tax rises by 120, the rate is 0.2 and the part is 1,460.
                    Pagar_Calc = (Pagar / 365) * DiasCalc
                    Sueldo_Simulado = Rdiario_Calc + Pagar_Calc
                    JCalcSimulado.CalculoReglamento113_(Sueldo_Simulado)
                    Diff_mensual_ISPT = JCalcSimulado.ISPT - JCalc.ISPT

                    If Pagar_Calc <> 0 Then
                        Diff_Entre_Sueldo = (Diff_mensual_ISPT) / Pagar_Calc
                        Proporcional_Pagar = (Pagar) * Diff_Entre_Sueldo
                    Else
                        Proporcional_Pagar = 0
                    End If
                End If
            Else
                Proporcional_Pagar = 0
            End If

            If C_CONCEPTOS("21").Reglamento = 86 Then
                Pagar = C_CONCEPTOS("21").Total - C_CONCEPTOS("EX21").Total
                Pagar_Calc = (Pagar / 365) * DiasCalc
                Sueldo_Simulado = Rdiario_Calc + Pagar_Calc
                ' A third instance keeps the simulation for 21 apart from both the base figure in
                ' JCalc and the figure for 30.
                JCalcDiff.CalculoReglamento113_(Sueldo_Simulado)


                Diff_mensual_ISPT = JCalcDiff.ISPT - JCalc.ISPT

                If Pagar_Calc <> 0 Then
                    Diff_Entre_Sueldo = (Diff_mensual_ISPT) / Pagar_Calc
                    Proporcional_Pagar_21 = (Pagar) * Diff_Entre_Sueldo
                Else
                    Proporcional_Pagar_21 = 0
                End If
            Else
                Proporcional_Pagar_21 = 0
            End If

            ' The two parts are added into 51B, replacing any earlier Total.
            C_CONCEPTOS("51B").Total = Proporcional_Pagar + Proporcional_Pagar_21
            '26 de Julio del 2011. ESPECIAL 5507
            'Todos cero, fiestas patrias caen domingo en viernes y tambien pagan
            'impuestos y creditos
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' IMP1, CRED, 51 and 51A are cleared only when IsEspecial is set and IsEspecial2
                ' is not. A tax routine run afterwards would write them again, so this clearing
                ' has effect only after that routine.
                C_CONCEPTOS("51A").Total = 0
                C_CONCEPTOS("51").Total = 0
                C_CONCEPTOS("IMP1").Total = 0
                C_CONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the average tax rate of the monthly base to PGR3 and writes the result to 51C.
    ''' Example: a base of 15,000 taxed at 1,500 gives a rate of 0.1, so a PGR3 of 2,000 gives 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim D2 As Integer
            Dim SDI_A_31 As Double
            Dim JCalc As New CLS_IMPUESTOS
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Rdiario_Calc As Double
            Dim D2_Calculo As Integer
            Dim PGR As Double
            Dim Proporciçon_ISR As Double = 0
            Dim ISR_Pago As Double

            C_CONCEPTOS = mCONCEPTOS

            D2_Calculo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Rdiario_Calc = mTRABAJADOR.SueldoDiario * D2_Calculo
            ' A zero or negative base would make the rate divide by zero, so 51C is then left
            ' unchanged.
            If Rdiario_Calc > 0 Then
                JCalc.CalculoReglamento113_(Rdiario_Calc)
                Proporciçon_ISR = JCalc.ISPT / Rdiario_Calc

                PGR = C_CONCEPTOS("PGR3").Total

                ISR_Pago = PGR * Proporciçon_ISR
                C_CONCEPTOS("51C").Total = ISR_Pago
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D takes Cap1 when Cap3 is zero, even if Cap1 is zero too; any nonzero Cap3 sets
    ''' 0.01 instead. When 51D is not captured, its Total stays as is.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim C_CONCEPTO As CLS_CONCEPTO

            C_CONCEPTO = mCONCEPTOS.Item("51D")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap3 = 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                Else
                    C_CONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51B with the first nonzero capture, with no Capturado check. When this runs after
    ''' d_51x_REGLAMENTO_86_, a capture replaces the computed value; with no capture, the computed
    ''' value stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C_CONCEPTOS("51B").Cap1 <> 0 Then
                C_CONCEPTOS("51B").Total = C_CONCEPTOS("51B").Cap1
            ElseIf C_CONCEPTOS("51B").Cap2 <> 0 Then
                C_CONCEPTOS("51B").Total = C_CONCEPTOS("51B").Cap2
            ElseIf C_CONCEPTOS("51B").Cap3 <> 0 Then
                C_CONCEPTOS("51B").Total = C_CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or zero, and ignores Cap2 and Cap3; otherwise each 51C balance
    ''' entry is drawn down by its discount.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Credito As Double
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' When mSALDOS is Nothing, the Total stays unchanged.
                If mSALDOS IsNot Nothing Then
                    For Each sdos As CLS_SALDOS In mSALDOS
                        If sdos.ClaveConcepto = "51C" Then
                            ' Example: a balance of 500 with a discount of 200 adds 200 and leaves
                            ' 300. A balance of 150 with a discount of 200 adds only 150 and
                            ' leaves 0. Equal values add the whole balance and leave 0.
                            Credito = sdos.Saldo - sdos.Descuento
                            ' += keeps whatever 51C already held, such as an amount from rule 79.
                            ' With several 51C entries, each one adds to the Total, but Saldo ends
                            ' with the last entry's remainder.
                            mCONCEPTOS("51C").Total += IIf(Credito > 0, sdos.Descuento, sdos.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Credito > 0, Credito, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
End Class
