' Computes individual payroll concept totals for one worker and period, writing each result into
' the shared concept collection that every method receives and changes in place. Most methods let
' a captured amount override the formula, taking the first nonzero of Cap1, Cap2 and Cap3. Income
' concepts add their taxable part to the running PGR1 total, and the ISPT methods read PGR1 to set
' IMP1, CRED, 51 and 51A, so income concepts must run before the tax methods. The adjustment
' methods then set 51B, 51C and 51D. Every method catches its own exceptions and shows them in a
' message box instead of rethrowing, so a failure can leave totals partly written.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_SQL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_KARDEX
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FONACOT

Partial Public Class CLS_JALSARA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' DEVOLUCION FONDO DE AHORRO EMPRESA
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTO = mCONCEPTOS.Item("44A")
            ' When 44A is not captured the method changes nothing, so its Total keeps whatever it
            ' already held. When it is captured, the first nonzero of Cap1, Cap2 and Cap3 wins,
            ' and all three being zero forces the total to 0.
            If vCONCEPTO.Capturado Then
                If vCONCEPTO.Cap1 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap1
                ElseIf vCONCEPTO.Cap2 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap2
                ElseIf vCONCEPTO.Cap3 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap3
                Else
                    vCONCEPTO.Total = 0
                End If
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' LIQUIDACION FONDO DE AHORRO TRABAJADOR
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTO = mCONCEPTOS.Item("43")
            ' A captured concept never falls back to the formula, even when every Cap is zero; it
            ' is then set to 0.
            If vCONCEPTO.Capturado Then
                If vCONCEPTO.Cap1 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap1
                ElseIf vCONCEPTO.Cap2 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap2
                ElseIf vCONCEPTO.Cap3 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap3
                Else
                    vCONCEPTO.Total = 0
                End If
            Else
                ' Annual accumulation of 54 minus half of the current 71 total: with 54
                ' accumulated at 10000 and 71 at 800, the result is 10000 - 400 = 9600. Concept 71
                ' must already hold its total for this period.
                vCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' LIQUIDACION FONDO DE AHORRO EMPRESA
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTO = mCONCEPTOS.Item("43A")
            If vCONCEPTO.Capturado Then
                If vCONCEPTO.Cap1 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap1
                ElseIf vCONCEPTO.Cap2 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap2
                ElseIf vCONCEPTO.Cap3 <> 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap3
                Else
                    vCONCEPTO.Total = 0
                End If
            Else
                ' Same formula as concept 43, on the company's accumulation 54A.
                vCONCEPTO.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' VALES DE DESPENSA
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS = mCONCEPTOS
            Dim xExcento As Double

            ' The Integer declaration rounds fractional day totals when they are stored, so 15.5
            ' days becomes 16.
            Dim vDiasCalculo As Integer = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total
            Dim vSalarioMinimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
            Dim vLimiteExentoDiario As Double
            Dim vLimiteExentoPeriodo As Double
            ' Cap for the period is the minimum wage times 15.2, rounded to a whole unit. With a
            ' minimum wage of 100 it is 1520.
            vLimiteExentoPeriodo = vSalarioMinimo * 15.2
            vLimiteExentoPeriodo = Math.Round(vLimiteExentoPeriodo, 0)

            Dim tmpVales As Double = 0
            Dim vSPG3 As Double
            ' A captured amount is taken from Cap1 only, and it still goes through the cap and the
            ' rounding below.
            If mCONCEPTOS.Item("45").Capturado Then
                vSPG3 = mCONCEPTOS.Item("45").Cap1

            Else
                ' Doubling single quotes keeps a worker key that contains an apostrophe from
                ' breaking the DataTable.Select filter expression.
                Dim vWhere As String = "CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "'"
                Dim reg() As DataRow

                reg = gdtDATOsEXTRAS.Select(vWhere)
                If reg.Length > 0 Then
                    ' A null per-day amount counts as 0; otherwise it is multiplied by the worked
                    ' plus vacation days. At 120 per day over 15 days that gives 1800.
                    tmpVales = IIf(Not IsDBNull(reg(0)!vales_despensa), reg(0)!vales_despensa, 0)
                    tmpVales = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total) * tmpVales

                End If
                vSPG3 = tmpVales
            End If

            ' Continuing the example, 1800 is cut down to the 1520 cap.
            If vSPG3 > vLimiteExentoPeriodo Then vSPG3 = vLimiteExentoPeriodo

            ' A fraction above one half rounds up and anything else is dropped, so 1520.6 becomes
            ' 1521 while 1520.5 becomes 1520. Option Strict Off lets the Double pass into
            ' Decimal.Truncate.
            If vSPG3 - Decimal.Truncate(vSPG3) > 0.5 Then
                vSPG3 = Decimal.Truncate(vSPG3) + 1
            Else
                vSPG3 = Decimal.Truncate(vSPG3)
            End If

            vCONCEPTOS.Item("45").Total = vSPG3 'aplicar segun tabla trabajadores()

            ' The same variable is reused for a second limit, the minimum wage times the days.
            ' With 100 and 15 days this is 1500, so a total of 1520 splits into 1500 exempt and 20
            ' taxable.
            vLimiteExentoPeriodo = vSalarioMinimo * vDiasCalculo
            xExcento = IIf(vCONCEPTOS.Item("45").Total <= vLimiteExentoPeriodo, vCONCEPTOS.Item("45").Total, vLimiteExentoPeriodo)

            vCONCEPTOS.Item("EX49").Total = xExcento
            ' EXEN and PGR1 are running sums shared by all concepts and are added to rather than
            ' assigned, so each call adds this concept again.
            vCONCEPTOS.Item("EXEN").Total += vCONCEPTOS.Item("EX49").Total
            vCONCEPTOS.Item("PGR1").Total += vCONCEPTOS.Item("45").Total - vCONCEPTOS.Item("EX49").Total

            ' The exempt share computed from 45 is stored on 45, and 45's taxable part is
            ' derived from 45's own total.
            vCONCEPTOS.Item("45").Exento = xExcento
            vCONCEPTOS.Item("45").Gravado = vCONCEPTOS.Item("45").Total - vCONCEPTOS.Item("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SUBSIDIO POR INCAPACIDAD
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Cap1 is a count of days paid at 40 percent of the daily salary: with a daily salary
            ' of 500 and 3 days the total is 600. Cap2 and Cap3 are taken as amounts.
            If vCONCEPTOS.Item("46").Cap1 <> 0 Then

                vCONCEPTOS.Item("46").Total = vTRABAJADOR.SueldoDiario * 0.4 * vCONCEPTOS.Item("46").Cap1
            ElseIf vCONCEPTOS.Item("46").Cap2 <> 0 Then
                vCONCEPTOS.Item("46").Total = vCONCEPTOS.Item("46").Cap2
            ElseIf vCONCEPTOS.Item("46").Cap3 <> 0 Then
                vCONCEPTOS.Item("46").Total = vCONCEPTOS.Item("46").Cap3
            End If

            ' If no Cap is nonzero, the Total keeps its earlier value and that value is still
            ' added to PGR1. The whole amount is taxable.
            vCONCEPTOS.Item("PGR1").Total += vCONCEPTOS.Item("46").Total
            vCONCEPTOS.Item("46").Exento = 0
            vCONCEPTOS.Item("46").Gravado = vCONCEPTOS.Item("46").Total - vCONCEPTOS.Item("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AJUSTE SUELDOS NETOS
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS = mCONCEPTOS
            ' The first nonzero Cap wins. With none set, the existing Total is kept and is still
            ' added in full to the taxable sum PGR1.
            If vCONCEPTOS.Item("50").Cap1 <> 0 Then
                vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap1
            ElseIf vCONCEPTOS.Item("50").Cap2 <> 0 Then
                vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap2
            ElseIf vCONCEPTOS.Item("50").Cap3 <> 0 Then
                vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap3
            End If
            vCONCEPTOS.Item("PGR1").Total += vCONCEPTOS.Item("50").Total
            vCONCEPTOS.Item("50").Exento = 0
            vCONCEPTOS.Item("50").Gravado = vCONCEPTOS.Item("50").Total - vCONCEPTOS.Item("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' REGLAMENTO_86 de PTU 51x
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCONCEPTOS = mCONCEPTOS
        Dim vDiasMes As Integer
        Dim xGravadoAnual As Double

        Dim vGravadoNormal As Double
        Dim vGravadoReglamento79 As Double
        Dim vISPTNormal As New CLS_IMPUESTOS
        Dim vISPT79 As New CLS_IMPUESTOS
        Dim vISPTAnual As New CLS_IMPUESTOS
        Dim xISPT As Double
        Try
            ' Base is the daily salary times the days in the month of the period start, for
            ' example 31 days in a 31-day month. Its ISPT is taken from the value
            ' CalculoReglamento113_ leaves on the instance.
            vDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            xGravadoAnual = mTRABAJADOR.SueldoDiario * vDiasMes

            'CALCULO DE RETENCION TODO DEL MES NORMAL
            vISPTNormal.CalculoReglamento113_(xGravadoAnual)

            ' Only when concept 31 carries regulation value 86 is its taxable part spread;
            ' otherwise 51B is set to 0.
            If vCONCEPTOS.Item("31").Reglamento = 86 Then
                'calculo anual del PTU3
                vGravadoReglamento79 = vCONCEPTOS.Item("31").Total - vCONCEPTOS.Item("EX31").Total
                ' Taxable part is scaled by 30.4 over 365: a taxable 3650 gives 304, which is
                ' added to the monthly base before the tax is computed again.
                Dim vGravadoDiario As Double = vGravadoReglamento79 / 365 * 30.4
                Dim vGravadoAnualMasDias As Double = xGravadoAnual + vGravadoDiario
                Dim vRetPorDia As Double
                Dim vRetAcumulada As Double

                vISPT79.CalculoReglamento113_(vGravadoAnualMasDias)

                vRetAcumulada = vISPT79.ISPT - vISPTNormal.ISPT

                If vGravadoDiario <> 0 Then
                    ' The extra tax per unit of spread income becomes a rate applied to the full
                    ' taxable amount. If the extra tax is 30.4 on 304, the rate is 0.1 and 51B
                    ' becomes 365.
                    vRetPorDia = vRetAcumulada / vGravadoDiario
                    xISPT = vGravadoReglamento79 * vRetPorDia
                Else
                    xISPT = 0
                End If
            Else
                xISPT = 0
            End If
            ' Plain assignment, so this replaces any earlier 51B total from this run.
            vCONCEPTOS.Item("51B").Total = xISPT
        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CALCULO DE ISPT
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vCalculoImpuesto As Double
        Dim vDiasCalculo As Double
        Dim vDiasAnual As Double
        Dim vSUELDO_TOTAL As Double
        Dim vLimiteInferior As Double, vCuota As Double, vPorExedente As Double
        Dim vLimiteSubsidio As Double, vLimiteSubsidio1 As Double, vLimiteSubsidio2 As Double
        Dim vImpuesto As Double
        Dim vSubsidio As Double
        Dim vTabla As DataTable
        Dim vCalculoSubsidio As Double
        Dim vCalculoSubsidioMensual As Double
        Dim vTablaImpuesto As CLS_TABLAS_IMPUESTOS

        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTO = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vAnuales = mANUALES

            ' Current-period days include DVIG, DVAC and DPEND. The month-to-date days come from
            ' the monthly accumulations of the same three concepts.
            vDiasCalculo = vCONCEPTO.Item("DVIG").Total + vCONCEPTO.Item("DVAC").Total + vCONCEPTO.Item("DPEND").Total
            vDiasAnual = vAnuales.Item("DVIG").AcumuladoMensual + vAnuales.Item("DPEND").AcumuladoMensual + vAnuales.Item("DVAC").AcumuladoMensual


            ' Taxable income is projected to a month of 30.4166 days. In the first period, 6000
            ' over 15 days gives 12166.64. Later, the month's earlier PGR1 and days are pooled
            ' with the current ones, so 12000 over 30 days gives the same figure.
            If vPERIODO.IsMesInicio Then
                If vDiasCalculo > 0 Then vCalculoImpuesto = vCONCEPTO.Item("PGR1").Total / vDiasCalculo * 30.4166 Else vCalculoImpuesto = 0
            Else
                vCalculoImpuesto = vCONCEPTO.Item("PGR1").Total + vAnuales.Item("PGR1").AcumuladoMensual
                If (vDiasCalculo + vDiasAnual) <> 0 Then
                    vCalculoImpuesto = vCalculoImpuesto / (vDiasCalculo + vDiasAnual)
                    vCalculoImpuesto = vCalculoImpuesto * 30.4166
                Else
                    vCalculoImpuesto = 0
                End If
            End If

            'NUEVO 2014.09
            If vCONCEPTO.Item("PGR1").Cap1 <> 0 Then
                ' Captured PGR1 replaces the total and the projection is redone from the current
                ' period alone, which drops the month-to-date pooling.
                vCONCEPTO.Item("PGR1").Total = vCONCEPTO.Item("PGR1").Cap1
                If vDiasCalculo > 0 Then vCalculoImpuesto = vCONCEPTO.Item("PGR1").Total / vDiasCalculo * 30.4166 Else vCalculoImpuesto = 0
            ElseIf vCONCEPTO.Item("PGR1").Cap2 <> 0 Then
                vCONCEPTO.Item("PGR1").Total = vCONCEPTO.Item("PGR1").Cap2
                If vDiasCalculo > 0 Then vCalculoImpuesto = vCONCEPTO.Item("PGR1").Total / vDiasCalculo * 30.4166 Else vCalculoImpuesto = 0
            ElseIf vCONCEPTO.Item("PGR1").Cap3 <> 0 Then
                vCONCEPTO.Item("PGR1").Total = vCONCEPTO.Item("PGR1").Cap3
                If vDiasCalculo > 0 Then vCalculoImpuesto = vCONCEPTO.Item("PGR1").Total / vDiasCalculo * 30.4166 Else vCalculoImpuesto = 0
            End If

            ' Bracket rows are looked up by the projected monthly amount; table 113 supplies the
            ' tax and table 115 supplies the credit below.
            vTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vCalculoImpuesto)

            Dim vTablaImpuesto2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vCalculoImpuesto)
            Dim vTablaImpuesto3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vCalculoImpuesto)

            vLimiteInferior = vTablaImpuesto.LimiteInferior
            vCuota = vTablaImpuesto.CuotaFija
            vPorExedente = vTablaImpuesto.Excedente / 100
            ' Marginal tax formula: with a projected 12166.64, a lower limit of 10000, 20 percent
            ' and a fixed fee of 1000, the tax is 2166.64 × 0.2 + 1000 = 1433.33.
            vImpuesto = (vCalculoImpuesto - vLimiteInferior) * vPorExedente + vCuota

            ' Monthly tax is scaled back to the days paid. After the first period, it covers all
            ' the month's days and the IMP1 already withheld this month is subtracted, so this
            ' period carries only the difference.
            If vPERIODO.IsMesInicio Then
                vCONCEPTO.Item("IMP1").Total = vImpuesto / 30.4166 * vDiasCalculo
            Else
                vCONCEPTO.Item("IMP1").Total = (vImpuesto / 30.4166 * (vDiasCalculo + vDiasAnual)) - vAnuales.Item("IMP1").AcumuladoMensual
            End If

            ' Captured overrides for IMP1 apply only when it is flagged as captured, and they
            ' replace the prorated figure before the net is taken.
            If vCONCEPTO.Item("IMP1").Capturado Then
                If vCONCEPTO.Item("IMP1").Cap1 <> 0 Then
                    vCONCEPTO.Item("IMP1").Total = vCONCEPTO.Item("IMP1").Cap1
                ElseIf vCONCEPTO.Item("IMP1").Cap2 <> 0 Then
                    vCONCEPTO.Item("IMP1").Total = vCONCEPTO.Item("IMP1").Cap2
                ElseIf vCONCEPTO.Item("IMP1").Cap3 <> 0 Then
                    vCONCEPTO.Item("IMP1").Total = vCONCEPTO.Item("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are cleared on every call and are not set again here.
            vCONCEPTO.Item("SUBS").Total = 0
            vCONCEPTO.Item("SUBN").Total = 0

            ' Credit is the fixed amount from table 115 and is prorated exactly like the tax,
            ' including subtracting the CRED already given earlier in the month.
            Dim vCalculoSubsidio2 = vTablaImpuesto3.CuotaFija
            If vPERIODO.IsMesInicio Then      'CALCULO SUBSIDIO ANTERIOR
                vCONCEPTO.Item("CRED").Total = vCalculoSubsidio2 / 30.4166 * vDiasCalculo
            Else
                vCONCEPTO.Item("CRED").Total = (vCalculoSubsidio2 / 30.4166 * (vDiasCalculo + vDiasAnual)) - vAnuales.Item("CRED").AcumuladoMensual
            End If

            ' Unlike IMP1, these CRED overrides apply whenever a Cap is nonzero, without checking
            ' the captured flag.
            If vCONCEPTO.Item("CRED").Cap1 <> 0 Then
                vCONCEPTO.Item("CRED").Total = vCONCEPTO.Item("CRED").Cap1
            ElseIf vCONCEPTO.Item("CRED").Cap2 <> 0 Then
                vCONCEPTO.Item("CRED").Total = vCONCEPTO.Item("CRED").Cap2
            ElseIf vCONCEPTO.Item("CRED").Cap3 <> 0 Then
                vCONCEPTO.Item("CRED").Total = vCONCEPTO.Item("CRED").Cap3
            End If


            ' Tax minus credit: a positive result goes to 51, and zero or a negative result goes
            ' to 51A with its sign kept, so 51A holds 0 or a negative value.
            Dim vCalculoMensual As Double = vCONCEPTO.Item("IMP1").Total - vCONCEPTO.Item("CRED").Total
            If vCalculoMensual > 0 Then
                vCONCEPTO.Item("51").Total = vCalculoMensual
                vCONCEPTO.Item("51A").Total = 0
            Else
                vCONCEPTO.Item("51").Total = 0
                vCONCEPTO.Item("51A").Total = vCalculoMensual
            End If

            '---------------SI TIENE VALOR CAPTURADO-------------------
            If vCONCEPTO.Item("51").Capturado Then
                If vCONCEPTO.Item("51").Cap1 <> 0 Then
                    vCONCEPTO.Item("51").Total = vCONCEPTO.Item("51").Cap1
                ElseIf vCONCEPTO.Item("51").Cap2 <> 0 Then
                    vCONCEPTO.Item("51").Total = vCONCEPTO.Item("51").Cap2
                ElseIf vCONCEPTO.Item("51").Cap3 <> 0 Then
                    vCONCEPTO.Item("51").Total = vCONCEPTO.Item("51").Cap3
                End If
            End If
            ' A captured 51 replaces only 51, and 51A keeps its computed value. Any nonzero 51A
            ' Cap replaces 51A regardless of its captured flag.
            If vCONCEPTO.Item("51A").Cap1 <> 0 Then
                vCONCEPTO.Item("51A").Total = vCONCEPTO.Item("51A").Cap1
            ElseIf vCONCEPTO.Item("51A").Cap2 <> 0 Then
                vCONCEPTO.Item("51A").Total = vCONCEPTO.Item("51A").Cap2
            ElseIf vCONCEPTO.Item("51A").Cap3 <> 0 Then
                vCONCEPTO.Item("51A").Total = vCONCEPTO.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CALCULO DE ISPT SEGUN TABLAS
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xGravMov As Double
        Dim vCalculo As Double
        Dim vImpuesto As Double
        Dim vSubsidio As Double
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            '******************************************************************************
            '*** CALCULO DE IMPUESTOS Y CREDITOS SOLO DEL MOVIMIENTO SIN PROMEDIAR
            '******************************************************************************
            xGravMov = vCONCEPTOS.Item("PGR1").Total

            ' No projection or month-to-date pooling is done here: the tax and credit come
            ' straight from the current PGR1, using the table named by the period's Tabla_Ispt. A
            ' PGR1 of zero or less leaves both at 0.
            vImpuesto = 0
            vSubsidio = 0
            If xGravMov > 0 Then
                ' Table name is trimmed before lookup, so stray spaces in the period setting don't
                ' change which table is used.
                vImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, xGravMov)
                vSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, xGravMov)
            End If

            vCONCEPTOS.Item("IMP1").Total = vImpuesto
            vCONCEPTOS.Item("CRED").Total = vSubsidio

            vCalculo = vCONCEPTOS.Item("IMP1").Total - vCONCEPTOS.Item("CRED").Total

            ' When tax equals credit exactly, neither branch runs, so 51 and 51A keep whatever
            ' they held before this call.
            If vCalculo > 0 Then
                vCONCEPTOS.Item("51").Total = vCalculo
                vCONCEPTOS.Item("51A").Total = 0
            ElseIf vCalculo < 0 Then
                vCONCEPTOS.Item("51").Total = 0
                vCONCEPTOS.Item("51A").Total = vCalculo
            End If

            '---------------SI TIENE VALOR CAPTURADO-------------------
            If vCONCEPTOS.Item("51").Capturado Then
                ' Capturing 51 forces 51A to 0, so only one of the pair carries a value.
                vCONCEPTOS.Item("51A").Total = 0
                If vCONCEPTOS.Item("51").Cap1 <> 0 Then
                    vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap1
                ElseIf vCONCEPTOS.Item("51").Cap2 <> 0 Then
                    vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap2
                ElseIf vCONCEPTOS.Item("51").Cap3 <> 0 Then
                    vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap3
                End If
            End If
            ' Checked after 51, so if both are captured 51A wins and 51 ends at 0.
            If vCONCEPTOS.Item("51A").Capturado Then
                vCONCEPTOS.Item("51").Total = 0
                If vCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap1
                ElseIf vCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap2
                ElseIf vCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' REGLAMENTO_86 de 30
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCONCEPTOS = mCONCEPTOS
        Dim vDiasMes As Integer
        Dim xGravadoAnual As Double
        Dim xGravadoAnual21 As Double

        Dim vGravadoNormal As Double
        Dim vGravadoReglamento79 As Double
        Dim vISPTNormal As New CLS_IMPUESTOS
        Dim vISPT79 As New CLS_IMPUESTOS
        Dim vISPTAnual As New CLS_IMPUESTOS
        Dim xISPT30 As Double
        Dim xISPT21 As Double
        Try
            ' This variant always uses a 30-day month, whatever the period dates are.
            vDiasMes = 30
            xGravadoAnual = mTRABAJADOR.SueldoDiario * vDiasMes

            'CALCULO DE RETENCION TODO DEL MES NORMAL
            vISPTNormal.CalculoReglamento113_(xGravadoAnual)

            '*** VIENE CAPTURADO COMO CONCEPTO AJUSTE ISPT VACACIONES 
            '*** INCLUYENDO PRIMA VACACIONAL,DOMINICAL, AGUINALDO
            If vCONCEPTOS.Item("30").Reglamento = 86 Then
                ' A captured 51B takes priority, then a captured 51D. Either one supplies the
                ' concept 30 part through its Cap1 directly, skipping the formula.
                If vCONCEPTOS.Item("51B").Capturado Then                 'para razones de penciones
                    xISPT30 = vCONCEPTOS.Item("51B").Cap1
                ElseIf vCONCEPTOS.Item("51D").Capturado Then
                    xISPT30 = vCONCEPTOS.Item("51D").Cap1
                Else
                    vGravadoNormal = vCONCEPTOS.Item("30").Total - vCONCEPTOS.Item("EX30").Total
                    ' Taxable part of concept 30 spread over 30 days: a taxable 3650 gives 300.
                    ' The extra tax on the base plus 300, divided by 300, gives the rate applied
                    ' to the full 3650.
                    vGravadoReglamento79 = vGravadoNormal / 365 * vDiasMes
                    Dim vGravadoAnualMasDias As Double = xGravadoAnual + vGravadoReglamento79
                    Dim vRetPorDia As Double
                    Dim vRetAcumulada As Double
                    Dim xISPT As Double

                    vISPT79.CalculoReglamento113_(vGravadoAnualMasDias)

                    vRetAcumulada = vISPT79.ISPT - vISPTNormal.ISPT

                    If vGravadoReglamento79 <> 0 Then
                        vRetPorDia = vRetAcumulada / vGravadoReglamento79
                        xISPT30 = vGravadoNormal * vRetPorDia
                    Else
                        xISPT30 = 0
                    End If
                End If
            Else
                xISPT30 = 0
            End If

            'calculo ISPT del concepto 21 que viene de la primera nomina de periodicidad sin reglamento
            'REGLAMENTO 86
            If vCONCEPTOS.Item("21").Reglamento = 86 Then
                ' Concept 21 follows the same spread when its regulation value is 86, but it has
                ' no captured shortcut.
                vGravadoNormal = vCONCEPTOS.Item("21").Total - vCONCEPTOS.Item("EX21").Total
                vGravadoReglamento79 = vGravadoNormal / 365 * vDiasMes
                Dim vGravadoAnualMasDias As Double = xGravadoAnual + vGravadoReglamento79
                Dim vRetPorDia As Double
                Dim vRetAcumulada As Double
                Dim xISPT As Double

                vISPTAnual.CalculoReglamento113_(vGravadoAnualMasDias)

                vRetAcumulada = vISPTAnual.ISPT - vISPTNormal.ISPT

                If vGravadoReglamento79 <> 0 Then
                    vRetPorDia = vRetAcumulada / vGravadoReglamento79
                    xISPT21 = vGravadoNormal * vRetPorDia
                Else
                    xISPT21 = 0
                End If
            Else
                xISPT21 = 0
            End If

            ' Both parts are summed into 51B by assignment, replacing any earlier 51B total from
            ' this run.
            vCONCEPTOS.Item("51B").Total = xISPT30 + xISPT21

            'NUEVO
            'CONCEPTO 51A NO APARECE EN PERIODO ESPECIAL
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' These zeros hold only if the methods that write IMP1, CRED, 51 and 51A do not
                ' run again later in the same calculation.
                vCONCEPTOS.Item("51A").Total = 0
                vCONCEPTOS.Item("51").Total = 0
                vCONCEPTOS.Item("IMP1").Total = 0
                vCONCEPTOS.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' REGLAMENTO_79
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS = mCONCEPTOS
        Dim vDiasMes As Integer
        Dim xGravadoAnual As Double

        Dim vGravadoNormal As Double
        Dim xISPT = 0.0
        Dim vISPTNormal As New CLS_IMPUESTOS
        Try
            vDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' If the monthly base is zero or negative, the block is skipped and 51C keeps its
            ' earlier total.
            xGravadoAnual = mTRABAJADOR.SueldoDiario * vDiasMes

            'CALCULO DE RETENCION TODO DEL MES NORMAL
            If xGravadoAnual > 0 Then
                vISPTNormal.CalculoReglamento113_(xGravadoAnual)
                ' Effective rate is the tax on the monthly base divided by that base, and it is
                ' applied to PGR3. A tax of 1500 on 15000 gives 0.1, so a PGR3 of 2000 yields 200
                ' in 51C.
                xISPT = vISPTNormal.ISPT / xGravadoAnual
                vGravadoNormal = vCONCEPTOS.Item("PGR3").Total
                Dim vResultado As Double = vGravadoNormal * xISPT
                vCONCEPTOS.Item("51C").Total = vResultado
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    'AJUSTE AL CALCULO DEL ISPT SIN CONSIDERAR EL MES POR DIAS.
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTO = mCONCEPTOS.Item("51D")
            'AGREGADO 12-01-2018
            If vCONCEPTO.Capturado Then
                ' A captured 51D takes its Cap1 when Cap3 is zero, even if Cap1 is zero too; any
                ' nonzero Cap3 sets exactly 0.01. An uncaptured 51D is left unchanged.
                If vCONCEPTO.Cap3 = 0 Then
                    vCONCEPTO.Total = vCONCEPTO.Cap1
                Else
                    vCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AJUSTE ISPT
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any nonzero Cap overrides 51B without checking the captured flag. With all Caps at
            ' zero, the total computed earlier stays.
            Dim vCONCEPTOS = mCONCEPTOS
            '-----------------
            '       51B
            '-----------------
            If vCONCEPTOS.Item("51B").Cap1 <> 0 Then
                vCONCEPTOS.Item("51B").Total = vCONCEPTOS.Item("51B").Cap1
            ElseIf vCONCEPTOS.Item("51B").Cap2 <> 0 Then
                vCONCEPTOS.Item("51B").Total = vCONCEPTOS.Item("51B").Cap2
            ElseIf vCONCEPTOS.Item("51B").Cap3 <> 0 Then
                vCONCEPTOS.Item("51B").Total = vCONCEPTOS.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AJUSTE AL CREDITO AL SALARIO
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Captured 51C uses Cap1 only, and a zero Cap1 gives 0.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim vSALDO As Double
                    ' Each 51C balance adds its scheduled discount while the balance exceeds it;
                    ' otherwise it adds the whole remaining balance. A balance of 500 with a
                    ' discount of 200 adds 200 and leaves 300, while 150 with 200 adds 150 and
                    ' leaves 0. Totals are added to the existing 51C total.
                    For Each vSaldos As CLS_SALDOS In mSALDOS
                        If vSaldos.ClaveConcepto = "51C" Then
                            vSALDO = vSaldos.Saldo - vSaldos.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(vSALDO > 0, vSaldos.Descuento, vSaldos.Saldo)
                            ' Saldo is assigned rather than summed, so with several 51C balances
                            ' only the last one's remainder stays.
                            mCONCEPTOS.Item("51C").Saldo = IIf(vSALDO > 0, vSALDO, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
