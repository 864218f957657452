' Computes payroll concepts for one worker and period: savings-fund settlements, grocery vouchers,
' incapacity subsidy, net-salary adjustment, and the ISR tax with its reglamento additions and
' adjustments. Each method looks up concepts by code in the passed collection and reads their
' captured amounts (Capturado, Cap1 to Cap3) and other totals. It then writes its result back into
' Total, Exento or Gravado, and none sets a return value. p_45, p_46 and p_50 add their taxable
' part into PGR1, and the d_51 tax methods read PGR1 as their base, so the income methods must run
' first for their amounts to be taxed. The reglamento methods add to concept 51 with +=, while the
' d_51 tax methods assign it outright, so the reglamento methods must run after the tax method to
' keep their addition. Every method catches any exception, shows it in a message box and returns,
' leaving in place any totals it had already changed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_WELNOMEX
    Implements FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Sets concept 44A only when it was captured: the first non-zero of Cap1, Cap2, Cap3 becomes
    ''' Total, or 0 if all three are zero. An uncaptured 44A keeps its existing Total, and the other
    ''' parameters are not read.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '======================================================================================
        Try
            Dim oConcepto As CLS_CONCEPTO
            oConcepto = mCONCEPTOS("44A")
            If oConcepto.Capturado = True Then
                ' Exit Try leaves the block as soon as a non-zero capture is stored, so a later
                ' capture never overwrites an earlier one; e.g. Cap1 = 0, Cap2 = 250, Cap3 = 90
                ' gives Total 250.
                If oConcepto.Cap1 <> 0 Then oConcepto.Total = oConcepto.Cap1 : Exit Try
                If oConcepto.Cap2 <> 0 Then oConcepto.Total = oConcepto.Cap2 : Exit Try
                If oConcepto.Cap3 <> 0 Then oConcepto.Total = oConcepto.Cap3 : Exit Try
                ' Reached only when all three captures are zero.
                oConcepto.Total = 0
            End If

        Catch ex As Exception : MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 43. A captured value is taken in Cap1, Cap2, Cap3 order as in p_44A.
    ''' Otherwise Total is concept 54's annual accumulation less half of concept 71's current Total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '======================================================================================
        Try
            Dim oConcepto As CLS_CONCEPTO
            oConcepto = mCONCEPTOS("43")
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then oConcepto.Total = oConcepto.Cap1 : Exit Try
                If oConcepto.Cap2 <> 0 Then oConcepto.Total = oConcepto.Cap2 : Exit Try
                If oConcepto.Cap3 <> 0 Then oConcepto.Total = oConcepto.Cap3 : Exit Try
                oConcepto.Total = 0
            Else
                ' Example: 54 accumulated 10,000 and 71 Total 2,000 give 10,000 − 1,000 = 9,000.
                ' Concept 71 must already hold its value for this period when this runs.
                oConcepto.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception : MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_43 but writes concept 43A. The uncaptured formula reads the same concepts 54
    ''' and 71, so 43 and 43A come out equal when neither is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '======================================================================================
        Try
            Dim oConcepto As CLS_CONCEPTO
            oConcepto = mCONCEPTOS("43A")
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then oConcepto.Total = oConcepto.Cap1 : Exit Try
                If oConcepto.Cap2 <> 0 Then oConcepto.Total = oConcepto.Cap2 : Exit Try
                If oConcepto.Cap3 <> 0 Then oConcepto.Total = oConcepto.Cap3 : Exit Try
                oConcepto.Total = 0
            Else
                oConcepto.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception : MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes grocery vouchers (concept 45) and splits them into exempt and taxable parts. An
    ''' amount is produced only at month end or when 45 is captured; otherwise Valor stays 0 and 45
    ''' is set to 0. The amount is capped at SMDI and rounded to a whole number. It is then recorded
    ''' in 45 itself and in EX49, EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '======================================================================================
        Dim Valor As Double, oConceptos As CLS_COLLECTION_CONCEPTOS, DiasPeriodo As Integer, Dias0019 As Integer
        Dim PORCENTAJE_VALES As Double, SMDI As Double, M30_SM, M30_VD, VDMAX As Double
        Dim oPRODUCTIVO As CLS_CONCEPTO, VALES_AC As Double, FT As Double, ExentoMax As Double
        Dim SMDI_P As Double
        Dim oPERIODO As CLS_PERIODO, oTRABAJADOR As CLS_TRABAJADORc

        Try
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            oConceptos = mCONCEPTOS
            '===== Variables del calculo - - -
            Dias0019 = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total
            ' Days already accumulated earlier in the month (DVIG, DVAC, DPEND from the annual
            ' collection), added to this period's Dias0019 in the per-day formula.
            DiasPeriodo = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            ' Month-to-date totals of concepts 01, 05 and 20, the base of the percentage formula.
            ' This and DiasPeriodo are reset to 0 just below when the hire date falls inside this
            ' period, so only the current period counts for a worker hired within it.
            VALES_AC = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual
            '========== Verificar si ingreso al inicio del mes - - - - - - - - - - - 
            If oTRABAJADOR.FechaIngreso >= oPERIODO.FechaInicial And oTRABAJADOR.FechaIngreso <= oPERIODO.FechaFinal Then DiasPeriodo = 0 : VALES_AC = 0
            '========== obtener los valores de salario minimo general. para
            SMDI_P = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
            '          esta funcion es para el calculo del TOPE MAXIMO de acuerdo con la
            '          legislacion vigente
            SMDI = SMDI_P * 15.2
            ' Rounded to whole units; this computed cap is replaced on the next line.
            SMDI = Math.Round(SMDI, 0)
            '========== modificación para autorizar el calculo de acuerdo con los datos de la autorizacion======
            SMDI = 1558
            PORCENTAJE_VALES = 0
            ' Both start at 0, so a period that is neither month end nor captured stores 0 in
            ' concept 45.
            Valor = 0
            '========== calculo si es mensual
            If (oPERIODO.IsMesFin = True Or oConceptos("45").Capturado = True) Then
                ' A captured 45 overrides the formula. Only Cap1 is read, and a zero Cap1 gives 0
                ' even if Cap2 or Cap3 hold values.
                If oConceptos("45").Capturado = True Then
                    If oConceptos("45").Cap1 <> 0 Then
                        Valor = oConceptos("45").Cap1
                    Else
                        Valor = 0
                    End If
                Else
                    ' Workers whose trimmed TipoTrabajador starts with S get a per-day amount. All
                    ' others, including an empty type, get a percentage of income.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PORCENTAJE_VALES = gPARAMS02.ValesDespensaSp
                        ' Eight daily minimums per 30 days, times the days of this period plus
                        ' those earlier in the month; e.g. SMDI_P 100, Dias0019 15, DiasPeriodo 0
                        ' gives 100 × 8 / 30 × 15 = 400.
                        Valor = SMDI_P * 8 / 30 * (Dias0019 + DiasPeriodo)
                    Else
                        PORCENTAJE_VALES = gPARAMS02.ValesDespensaCp
                        ' Current totals of 01, 05 and 20 plus their month-to-date accumulation,
                        ' times the rate from gPARAMS02; e.g. 3,000 + 3,000 at 0.10 gives 600.
                        Valor = ((oConceptos("01").Total + oConceptos("05").Total + oConceptos("20").Total) + VALES_AC) * PORCENTAJE_VALES
                    End If
                End If

            End If
            '**************************************************************************************
            '************* Calculo de los vales de despensa - (Liquidacion) - (MARS-27-2009)
            '**************************************************************************************
            If Valor > SMDI Then Valor = SMDI
            ' Rounds to a whole number with halves going down. A fraction above 0.5 rounds up
            ' (123.7 → 124), while exactly 0.5 or less truncates (123.5 → 123). Valor is converted
            ' to Decimal for Truncate and back to Double.
            If Valor - Decimal.Truncate(Valor) > 0.5 Then
                Valor = Decimal.Truncate(Valor) + 1
            Else
                Valor = Decimal.Truncate(Valor)
            End If

            ' Because the cap is a whole number, rounding cannot lift Valor above it, so Total
            ' never exceeds SMDI.
            oConceptos("45").Total = Valor
            '======== clasificacion del ingreso exento - gravado
            ExentoMax = IIf(oConceptos("45").Total <= SMDI, oConceptos("45").Total, SMDI)
            ' With Total already no greater than SMDI, the IIf above picks Total, so EX49 holds
            ' the whole voucher amount.
            oConceptos("EX49").Total = ExentoMax
            ' EXEN and PGR1 are running sums across concepts in the period. Because they use +=,
            ' calling this method twice in one run counts the vouchers twice.
            oConceptos("EXEN").Total += oConceptos("EX49").Total
            ' Only the taxable remainder goes into PGR1, the base later read by the d_51 tax
            ' methods; given the capping above it comes out zero.
            oConceptos("PGR1").Total += oConceptos("45").Total - oConceptos("EX49").Total
            oConceptos("45").Exento = ExentoMax
            ' Gravado is whatever Total exceeds Exento, matching the amount added to PGR1.
            oConceptos("45").Gravado = oConceptos("45").Total - oConceptos("45").Exento

        Catch ex As Exception : MessageBox.Show("p_45_ValesDespensa_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the incapacity subsidy (concept 46) from whichever capture is non-zero first, then
    ''' counts it entirely as taxable in PGR1. Unlike the savings-fund methods, it does not check
    ''' Capturado.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        Try
            Dim Valor As Double, oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc

            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            '========== calculo si es mensual
            If oConceptos("46").Cap1 <> 0 Then
                ' Cap1 is a day count paid at 40% of the daily wage; e.g. SueldoDiario 500 and
                ' Cap1 3 give 500 × 0.4 × 3 = 600.
                oConceptos("46").Total = oTrabajador.SueldoDiario * 0.4 * oConceptos("46").Cap1
            ElseIf oConceptos("46").Cap2 <> 0 Then
                ' Cap2 is a day count paid at the full daily wage.
                oConceptos("46").Total = oTrabajador.SueldoDiario * oConceptos("46").Cap2
            ElseIf oConceptos("46").Cap3 <> 0 Then
                ' Cap3 is taken as the amount itself.
                oConceptos("46").Total = oConceptos("46").Cap3
            End If
            ' If all captures are zero, Total keeps its previous value, and that value is still
            ' added to PGR1.
            oConceptos("PGR1").Total += oConceptos("46").Total
            ' No part is exempt, so Gravado equals Total.
            oConceptos("46").Exento = 0
            oConceptos("46").Gravado = oConceptos("46").Total - oConceptos("46").Exento

        Catch ex As Exception : MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net-salary adjustment (concept 50) from the first non-zero of Cap1, Cap2, Cap3 and
    ''' adds it in full to the taxable base PGR1. With no captures, the prior Total is kept and
    ''' still added.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        Dim vlrSumaIngresosGravados As Double, oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim vlrNeto As Double, Diferencia As Double, ExentoMax As Double, vlrSumaIngresosNetos As Double
        Dim DiasPeriodo As Integer
        Try
            oConceptos = mCONCEPTOS
            '========== calculo si es mensual
            If oConceptos("50").Cap1 <> 0 Then
                oConceptos("50").Total = oConceptos("50").Cap1
            ElseIf oConceptos("50").Cap2 <> 0 Then
                oConceptos("50").Total = oConceptos("50").Cap2
            ElseIf oConceptos("50").Cap3 <> 0 Then
                oConceptos("50").Total = oConceptos("50").Cap3
            End If
            oConceptos("PGR1").Total += oConceptos("50").Total
            ' Fully taxable: Exento is 0, so Gravado equals Total.
            oConceptos("50").Exento = 0
            oConceptos("50").Gravado = oConceptos("50").Total - oConceptos("50").Exento

        Catch ex As Exception : MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to ISR (concept 51) the tax attributable to concept 31 when it is flagged reglamento
    ''' 86. The taxable part of 31 is spread to a monthly share, and the tax is computed on the
    ''' month's salary with and without that share. The ratio of the tax increase to the share is
    ''' then applied to the whole taxable part.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        Dim AnualNormalIngresos As Double
        Dim oTrabajador As CLS_TRABAJADORc
        Dim AnualNormalIngresos2 As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim mesISPT As Double
        Dim SueldoDiario As Double
        Dim Diferencia As Double
        Dim FactorEspecial As Double
        Dim oIMPUESTOS As New CLS_IMPUESTOS
        Dim oREGLAMENTO As New CLS_IMPUESTOS
        Dim oREGLAMENTO_PTU As New CLS_IMPUESTOS
        Dim ISPT, ISPT_PTU As Double
        Dim IngresosPeriodo As Double
        Dim IngresosAnualesPTU As Double
        Dim IngresosAnuales As Double
        Dim LibrePTU As Double
        Dim ISPTsp As Double
        Dim vlrPTU, FactorPTU As Double

        Try
            oConceptos = mCONCEPTOS


            ' Days in the calendar month of the period start. Times SueldoDiario this gives the
            ' month's ordinary salary, e.g. 400 × 31 = 12,400.
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoDiario = mTRABAJADOR.SueldoDiario
            AnualNormalIngresos = SueldoDiario * DiasMes
            ' Tax on the ordinary salary alone; its ISPT property is read below as the baseline.
            oIMPUESTOS.CalculoReglamento113_(AnualNormalIngresos)

            '======================================================================================
            If oConceptos("31").Reglamento = 86 Then
                ' Taxable part of concept 31: its Total minus the exempt amount held in EX31.
                IngresosPeriodo = oConceptos("31").Total - oConceptos("EX31").Total
                ' Monthly share: the amount over 365 days times 30.4; e.g. 3,650 gives 304.
                LibrePTU = ((IngresosPeriodo / 365) * 30.4)
                IngresosAnualesPTU = AnualNormalIngresos + LibrePTU
                oREGLAMENTO_PTU.CalculoReglamento113_(IngresosAnualesPTU)
                ' Extra tax caused by adding the monthly share to the ordinary salary.
                ISPT = oREGLAMENTO_PTU.ISPT - oIMPUESTOS.ISPT
                If LibrePTU <> 0 Then
                    ' Effective rate on the share; e.g. extra tax 30.4 on a share of 304 gives
                    ' 0.10, and 3,650 × 0.10 = 365 is added. The zero check avoids dividing by an
                    ' empty share.
                    FactorPTU = ISPT / LibrePTU
                    vlrPTU = IngresosPeriodo * FactorPTU
                Else
                    vlrPTU = 0
                End If
            Else
                vlrPTU = 0
            End If

            ' Adds rather than assigns, so this must run after the tax method that sets concept
            ' 51, or that method will overwrite the addition.
            oConceptos("51").Total += vlrPTU
        Catch ex As Exception : MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR from the table named by the period's Tabla_Ispt, using the taxable base PGR1.
    ''' It stores the tax in IMP1 and the subsidy in CRED, and splits their difference into a charge
    ''' (51) or a refund (51A). Captured 51 or 51A then override.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        'Obtener registro DE LA CLASE IMPUESTO PERMANENTE
        Dim Excedente, Connotacion As Double, Resta, PorcImp, ISPT, basegrav As Double
        Dim CalcISPT, TopeRedImp As Double
        Dim Ingresos_Grav As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim Diferencia As Double
        Dim SubsidioISPT As Double
        Dim CreditoISPT As Double

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO

            ' PGR1 must already include every taxable income for the period; it is read once here.
            Ingresos_Grav = oConceptos("PGR1").Total
            'Calculo del impuesto mensualizado
            Connotacion = 0 : SubsidioISPT = 0
            ' With no positive base, tax and subsidy stay 0 and both table lookups are skipped.
            If Ingresos_Grav > 0 Then
                ' Both lookups take the same trimmed table name and base; the tax goes to IMP1 and
                ' the subsidy to CRED.
                Connotacion = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), Ingresos_Grav)
                SubsidioISPT = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), Ingresos_Grav)
            End If

            oConceptos("IMP1").Total = Connotacion
            oConceptos("CRED").Total = SubsidioISPT

            ' Tax minus subsidy; e.g. 700 − 200 puts 500 in 51, while 200 − 700 puts −500 in 51A.
            ' A difference of exactly zero matches neither branch, so 51 and 51A keep whatever
            ' Totals they had.
            Diferencia = oConceptos("IMP1").Total - oConceptos("CRED").Total
            'REVISAR SI SE CALCULA ISPT O DEVOLUCION SE ISPT
            If Diferencia > 0 Then
                oConceptos("51").Total = Diferencia
                oConceptos("51A").Total = 0
            ElseIf Diferencia < 0 Then
                oConceptos("51").Total = 0
                oConceptos("51A").Total = Diferencia
            End If

            '******************************************
            '********   Captura del ISPT   *************
            '******************************************
            If oConceptos("51").Capturado Then
                ' A captured 51 clears the refund and takes its first non-zero capture. If all
                ' captures are zero, 51 keeps the computed value.
                oConceptos("51A").Total = 0
                If oConceptos("51").Cap1 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap1
                ElseIf oConceptos("51").Cap2 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap2
                ElseIf oConceptos("51").Cap3 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap3
                End If
            End If
            ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
            If oConceptos("51A").Capturado Then
                oConceptos("51").Total = 0
                If oConceptos("51A").Cap1 <> 0 Then
                    oConceptos("51A").Total = oConceptos("51A").Cap1
                ElseIf oConceptos("51A").Cap2 <> 0 Then
                    oConceptos("51A").Total = oConceptos("51A").Cap2
                ElseIf oConceptos("51A").Cap3 <> 0 Then
                    oConceptos("51A").Total = oConceptos("51A").Cap3
                End If
            End If

        Catch ex As Exception : MessageBox.Show("d_51_ISPT_SegunTabla (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR for the period directly on the taxable base PGR1, using the Q variants of the
    ''' 113, 114 and 115 tables. Tax goes into IMP1, subsidy into SUBS with the unapplied remainder
    ''' in SUBN, and the net is split into 51 (charge) or 51A (refund). Non-zero captures on PGR1,
    ''' IMP1, 51 and 51A override their computed values at each step, so later steps use the
    ''' overridden amounts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        'Calculo del ISR para todo tipo de periodos
        'Obtener registro DE LA CLASE IMPUESTO PERMANENTE
        Dim Excedente, Connotacion As Double, Resta, PorcImp, ISPT, basegrav As Double
        Dim CalcISPT, TopeRedImp, Factor As Double
        Dim PeriodoDias As Double
        Dim Ingresos_Grav As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim vsInt As Double
        Dim SubsAjuste As Double
        Dim Diferencia As Double
        Dim SubsidioISPT As Double
        Dim CreditoISPT As Double
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oMovimientos As CLS_COLLECTION_CONCEPTOS
        Dim oTablaImpuesto113 As CLS_TABLAS_IMPUESTOS
        Dim oTablaImpuesto114 As CLS_TABLAS_IMPUESTOS
        Dim oTablaImpuesto115 As CLS_TABLAS_IMPUESTOS
        Dim LimiteInferior As Double
        Dim PorcImp113 As Double
        Dim CuotaFija113 As Double
        '=====================================
        Dim LimiteInferior114 As Double
        Dim PorcImp114 As Double
        Dim CuotaFija114 As Double
        Dim SubsidioCalculado As Double
        '=====================================
        Dim LimiteInferior115 As Double
        Dim PorcImp115 As Double
        Dim CuotaFija115 As Double
        Dim SubsidioCalculado115 As Double
        '=====================================
        Dim DiasProyecta As Double
        '*******************************************************************
        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO
            oMovimientos = mANUALES
            DiasProyecta = gPARAMS02.DiasProyecta
            '==================================================
            SubsAjuste = 0
            SubsidioISPT = 0
            ' A non-zero capture on PGR1 replaces the accumulated base before any lookup, so the
            ' tables see the captured amount.
            If oConceptos("PGR1").Cap1 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap1
            ElseIf oConceptos("PGR1").Cap2 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap2
            ElseIf oConceptos("PGR1").Cap3 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap3
            End If

            Ingresos_Grav = oConceptos("PGR1").Total
            '==================================================
            oTablaImpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113Q(Ingresos_Grav)
            ' Each table row is chosen by the same base; only its LimiteInferior, CuotaFija and
            ' Excedente are used.
            oTablaImpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114Q(Ingresos_Grav)
            oTablaImpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115Q(Ingresos_Grav)
            '==================================================
            'Calculo del impuesto mensualizado
            LimiteInferior = oTablaImpuesto113.LimiteInferior
            CuotaFija113 = oTablaImpuesto113.CuotaFija
            ' Excedente is stored as a percentage, hence the division by 100.
            PorcImp113 = oTablaImpuesto113.Excedente / 100
            ' Tax is the excess over the row's lower limit times its rate, plus its fixed fee;
            ' e.g. base 10,000, limit 8,000, Excedente 10 and fee 500 give 2,000 × 0.10 + 500 =
            ' 700.
            Connotacion = (Ingresos_Grav - LimiteInferior) * PorcImp113 + CuotaFija113
            oConceptos("IMP1").Total = Connotacion
            '*** Captura Manual ISPT
            If oConceptos("IMP1").Capturado Then
                ' Only a captured IMP1 is overridden, and only by a non-zero capture. The subsidy
                ' below is still computed from the base, not from the overridden tax.
                If oConceptos("IMP1").Cap1 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap1
                ElseIf oConceptos("IMP1").Cap2 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap2
                ElseIf oConceptos("IMP1").Cap3 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap3
                End If
            End If
            '==================================================
            'Calculo de subsidio
            LimiteInferior114 = oTablaImpuesto114.LimiteInferior
            CuotaFija114 = oTablaImpuesto114.CuotaFija
            PorcImp114 = oTablaImpuesto114.Excedente / 100
            ' Subsidy is the excess over table 114's lower limit multiplied by both the 113 and
            ' 114 rates, plus 114's fixed amount, then scaled by FactorSubcidio from gPARAMS02.
            SubsidioCalculado = ((Ingresos_Grav - LimiteInferior114) * PorcImp113 * PorcImp114 + CuotaFija114) * gPARAMS02.FactorSubcidio
            oConceptos("SUBS").Total = SubsidioCalculado
            ' SUBN holds the part of the same unscaled amount that FactorSubcidio leaves out; e.g.
            ' unscaled 300 at factor 0.8 gives SUBS 240 and SUBN 60.
            oConceptos("SUBN").Total = ((Ingresos_Grav - LimiteInferior114) * PorcImp113 * PorcImp114 + CuotaFija114) - SubsidioCalculado
            '==================================================
            'Calculo de credito
            CreditoISPT = oTablaImpuesto115.CuotaFija
            oConceptos("CRED").Total = CreditoISPT
            If oConceptos("CRED").Cap1 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap1
            ElseIf oConceptos("CRED").Cap2 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap2
            ElseIf oConceptos("CRED").Cap3 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap3
            End If
            oConceptos("CRED").Total = 0
            '==================================================
            'Calculo de ISPT Neto 
            vsInt = oConceptos("IMP1").Total - (oConceptos("SUBS").Total + oConceptos("CRED").Total)
            ' Net ISR is IMP1 minus SUBS and CRED, where CRED holds 0 at this point. A positive
            ' net is a charge in 51, while a zero or negative net goes to 51A and clears 51.
            If vsInt > 0 Then
                oConceptos("51").Total = vsInt
                oConceptos("51A").Total = 0
            Else
                oConceptos("51").Total = 0
                oConceptos("51A").Total = vsInt
            End If
            ' A captured 51 takes its first non-zero capture, but 51A is left as computed.
            If oConceptos("51").Capturado Then
                If oConceptos("51").Cap1 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap1
                ElseIf oConceptos("51").Cap2 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap2
                ElseIf oConceptos("51").Cap3 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap3
                End If
            End If

            ' Unlike 51, a non-zero 51A capture applies without checking Capturado, and 51 is not
            ' cleared.
            If oConceptos("51A").Cap1 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap1
            ElseIf oConceptos("51A").Cap2 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap2
            ElseIf oConceptos("51A").Cap3 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap3
            End If

        Catch ex As Exception : MessageBox.Show("d_51_ISR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR by projecting the period's taxable base to a month. PGR1 is divided by the
    ''' period's days (DVIG + DVAC + DPEND) and multiplied by 30.4166. Tables 113, 114 and 115 are
    ''' applied to that monthly base, and each tax, subsidy and credit is scaled back by the same
    ''' day ratio. The charge/refund split and the 51 and 51A overrides follow the same rules as
    ''' d_51_ISPT_.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        'Obtener registro DE LA CLASE IMPUESTO PERMANENTE
        Dim Excedente, Connotacion As Double, Resta, PorcImp, ISPT, basegrav As Double
        Dim CalcISPT, TopeRedImp, Factor As Double
        Dim PeriodoDias As Double
        Dim Ingresos_Grav As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim vsInt As Double
        Dim SubsAjuste As Double
        Dim Diferencia As Double
        Dim SubsidioISPT As Double
        Dim CreditoISPT As Double
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oMovimientos As CLS_COLLECTION_CONCEPTOS
        '==========================================
        'TABLAS DE IMPUESTOS
        '==========================================
        Dim oTablaImpuesto113 As CLS_TABLAS_IMPUESTOS
        Dim oTablaImpuesto114 As CLS_TABLAS_IMPUESTOS
        Dim oTablaImpuesto115 As CLS_TABLAS_IMPUESTOS
        Dim LimiteInferior As Double
        Dim PorcImp113 As Double
        Dim CuotaFija113 As Double
        '=====================================
        Dim LimiteInferior114 As Double
        Dim PorcImp114 As Double
        Dim CuotaFija114 As Double
        Dim SubsidioCalculado As Double
        '=====================================
        Dim LimiteInferior115 As Double
        Dim PorcImp115 As Double
        Dim CuotaFija115 As Double
        Dim SubsidioCalculado115 As Double
        '=====================================
        Dim DiasProyecta As Double
        '------------------------------------------
        '*******************************************************************
        Dim Dias0019 As Double
        '*******************************************************************
        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO
            DiasProyecta = gPARAMS02.DiasProyecta
            ' The projection constant used below is this fixed value; the gPARAMS02 value read
            ' just above is replaced.
            DiasProyecta = 30.4166
            '==================================================
            Dias0019 = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total
            ' e.g. PGR1 7,500 over 15 days gives 7,500 / 15 × 30.4166 ≈ 15,208.30 as the monthly
            ' base.
            Ingresos_Grav = oConceptos("PGR1").Total / Dias0019 * DiasProyecta
            ' A non-zero capture replaces PGR1, and the monthly base is recomputed from it with
            ' the same days.
            If oConceptos("PGR1").Cap1 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap1
                Ingresos_Grav = oConceptos("PGR1").Total / Dias0019 * DiasProyecta
            ElseIf oConceptos("PGR1").Cap2 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap2
                Ingresos_Grav = oConceptos("PGR1").Total / Dias0019 * DiasProyecta
            ElseIf oConceptos("PGR1").Cap3 <> 0 Then
                oConceptos("PGR1").Total = oConceptos("PGR1").Cap3
                Ingresos_Grav = oConceptos("PGR1").Total / Dias0019 * DiasProyecta
            End If

            '==================================================
            oTablaImpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingresos_Grav)
            ' Rows are chosen by the monthly base, not by the period amount.
            oTablaImpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingresos_Grav)
            oTablaImpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingresos_Grav)
            '==================================================
            'Calculo del impuesto mensualizado
            LimiteInferior = oTablaImpuesto113.LimiteInferior
            CuotaFija113 = oTablaImpuesto113.CuotaFija
            PorcImp113 = oTablaImpuesto113.Excedente / 100
            Connotacion = ((Ingresos_Grav - LimiteInferior) * PorcImp113 + CuotaFija113)
            ' Tax is computed monthly, then scaled back to the period: a monthly tax of 1,500 over
            ' 15 days gives 1,500 / 30.4166 × 15 ≈ 739.73.
            oConceptos("IMP1").Total = Connotacion / DiasProyecta * Dias0019

            '*** Captura Manual ISPT
            If oConceptos("IMP1").Capturado Then
                ' An IMP1 capture replaces the scaled tax directly, so it is taken as the period's
                ' amount without scaling.
                If oConceptos("IMP1").Cap1 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap1
                ElseIf oConceptos("IMP1").Cap2 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap2
                ElseIf oConceptos("IMP1").Cap3 <> 0 Then
                    oConceptos("IMP1").Total = oConceptos("IMP1").Cap3
                End If
            End If
            '==================================================
            'Calculo de subsidio
            LimiteInferior114 = oTablaImpuesto114.LimiteInferior
            CuotaFija114 = oTablaImpuesto114.CuotaFija
            PorcImp114 = oTablaImpuesto114.Excedente / 100
            ' Same subsidy formula as d_51_ISPT_, applied to the monthly base.
            SubsidioCalculado = ((Ingresos_Grav - LimiteInferior114) * PorcImp113 * PorcImp114 + CuotaFija114) * gPARAMS02.FactorSubcidio
            ' Subsidy and its unapplied remainder are both scaled to the period with the same day
            ' ratio as the tax.
            oConceptos("SUBS").Total = SubsidioCalculado / DiasProyecta * Dias0019
            oConceptos("SUBN").Total = ((Ingresos_Grav - LimiteInferior114) * PorcImp113 * PorcImp114 + CuotaFija114 - SubsidioCalculado) / DiasProyecta * Dias0019
            '==================================================
            'Calculo de credito
            CreditoISPT = oTablaImpuesto115.CuotaFija
            ' Credit is table 115's fixed amount scaled to the period. Non-zero captures on CRED
            ' replace it and feed the net below.
            oConceptos("CRED").Total = CreditoISPT / DiasProyecta * Dias0019
            '*************************
            If oConceptos("CRED").Cap1 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap1
            ElseIf oConceptos("CRED").Cap2 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap2
            ElseIf oConceptos("CRED").Cap3 <> 0 Then
                oConceptos("CRED").Total = oConceptos("CRED").Cap3
            End If
            '=========================================================================================
            'Calculo de ISPT Neto 
            vsInt = oConceptos("IMP1").Total - (oConceptos("SUBS").Total + oConceptos("CRED").Total)
            ' Net = IMP1 − SUBS − CRED. A positive net goes to 51; zero or negative goes to 51A,
            ' with 51 cleared.
            If vsInt > 0 Then
                oConceptos("51").Total = vsInt
                oConceptos("51A").Total = 0
            Else
                oConceptos("51").Total = 0
                oConceptos("51A").Total = vsInt
            End If

            If oConceptos("51").Capturado Then
                If oConceptos("51").Cap1 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap1
                ElseIf oConceptos("51").Cap2 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap2
                ElseIf oConceptos("51").Cap3 <> 0 Then
                    oConceptos("51").Total = oConceptos("51").Cap3
                End If
            End If

            ' Any non-zero 51A capture applies whether or not Capturado is set.
            If oConceptos("51A").Cap1 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap1
            ElseIf oConceptos("51A").Cap2 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap2
            ElseIf oConceptos("51A").Cap3 <> 0 Then
                oConceptos("51A").Total = oConceptos("51A").Cap3
            End If

        Catch ex As Exception : MessageBox.Show("d_51_ISPT_SA_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to ISR (concept 51) the tax attributable to concepts 30 and 21 whenever each is flagged
    ''' reglamento 86. It uses the same monthly-share method as d_51x_REGLAMENTO_86_PTU_ for each
    ''' concept separately. In a period that is IsEspecial but not IsEspecial2, it then clears 51,
    ''' 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        Dim AnualNormalIngresos As Double
        Dim AnualNormalIngresos2 As Double
        Dim AnualNormalIngresos3 As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim mesISPT As Double
        Dim SueldoDiario As Double
        Dim Diferencia As Double
        Dim FactorEspecial As Double
        Dim oIMPUESTOS As New CLS_IMPUESTOS
        Dim oIMPUESTOS2 As New CLS_IMPUESTOS
        Dim oReglamento21 As New CLS_IMPUESTOS
        Dim ISPT As Double
        Dim FACTOR As Double
        Dim LIBRE1 As Double
        Dim LIBRE2 As Double
        Dim AnualNormalLibre As Double
        Dim AnualNormalLibre2 As Double
        Dim ISPTsp As Double
        Dim ISPTsp2 As Double
        Dim Valor As Double

        Dim vlrProv31, vlrProv36 As Double
        Dim ISPT1, ISPT2 As Double
        Dim FactorProv31, FactorProv36 As Double

        Try
            oConceptos = mCONCEPTOS


            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoDiario = mTRABAJADOR.SueldoDiario
            AnualNormalIngresos = SueldoDiario * DiasMes
            ' Month's ordinary salary and its tax: the baseline both concepts are compared
            ' against.
            oIMPUESTOS.CalculoReglamento113_(AnualNormalIngresos)

            '======================================================================================
            If oConceptos("30").Reglamento = 86 Then
                ' Taxable part of concept 30 after its exempt amount EX30.
                FACTOR = oConceptos("30").Total - oConceptos("EX30").Total
                AnualNormalLibre = ((FACTOR / 365) * 30.4)
                AnualNormalIngresos2 = AnualNormalIngresos + AnualNormalLibre
                oIMPUESTOS2.CalculoReglamento113_(AnualNormalIngresos2)
                ' Extra tax from adding concept 30's monthly share. Each concept is measured alone
                ' against the ordinary-salary tax, not on top of the other.
                ISPTsp = oIMPUESTOS2.ISPT - oIMPUESTOS.ISPT
                If AnualNormalLibre <> 0 Then
                    FactorProv31 = ISPTsp / AnualNormalLibre
                    vlrProv31 = FACTOR * FactorProv31
                Else
                    vlrProv31 = 0
                End If

            Else
                vlrProv31 = 0
            End If

            If oConceptos("21").Reglamento = 86 Then
                ' Same steps for concept 21, using EX21 as its exempt amount.
                LIBRE2 = oConceptos("21").Total - oConceptos("EX21").Total
                AnualNormalLibre2 = ((LIBRE2 / 365) * 30.4)
                AnualNormalIngresos3 = AnualNormalIngresos + AnualNormalLibre2
                oReglamento21.CalculoReglamento113_(AnualNormalIngresos3)
                ISPTsp2 = oReglamento21.ISPT - oIMPUESTOS.ISPT
                If AnualNormalLibre2 <> 0 Then
                    FactorProv36 = ISPTsp2 / AnualNormalLibre2
                    vlrProv36 = LIBRE2 * FactorProv36
                Else
                    vlrProv36 = 0
                End If
            Else
                vlrProv36 = 0
            End If

            ' e.g. 365 from concept 30 and 120 from concept 21 add 485 to 51.
            Valor = vlrProv31 + vlrProv36
            oConceptos("51").Total += Valor
            ' This zeroing also discards the amount just added and any tax the ISR methods stored,
            ' so in such periods these concepts carry no ISR charge or refund.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                oConceptos("51A").Total = 0
                oConceptos("51").Total = 0
                oConceptos("IMP1").Total = 0
                oConceptos("CRED").Total = 0
            End If

        Catch ex As Exception : MessageBox.Show("CLS_WELNOMEX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 51C. A captured value (first non-zero of Cap1 to Cap3, else 0) ends the method.
    ''' Otherwise the effective tax rate on the month's ordinary salary is applied to the PGR3
    ''' total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '======================================================================================
        Dim AnualNormalIngresos As Double

        Dim DiasMes As Integer
        Dim mesISPT As Double
        Dim SueldoDiario As Double
        Dim Diferencia As Double
        Dim FactorEspecial As Double
        Dim oIMPUESTOS As New CLS_IMPUESTOS

        Dim Factor As Double = 0
        Dim Ingresos As Double
        Dim IngresosCalculo As Double
        Dim oConcepto As CLS_CONCEPTO
        Try

            oConcepto = mCONCEPTOS("51C")
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then oConcepto.Total = oConcepto.Cap1 : Exit Try
                If oConcepto.Cap2 <> 0 Then oConcepto.Total = oConcepto.Cap2 : Exit Try
                If oConcepto.Cap3 <> 0 Then oConcepto.Total = oConcepto.Cap3 : Exit Try
                ' An all-zero capture still sets 0 and skips the calculation.
                oConcepto.Total = 0 : Exit Try
            End If

            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            SueldoDiario = mTRABAJADOR.SueldoDiario
            AnualNormalIngresos = SueldoDiario * DiasMes
            oIMPUESTOS.CalculoReglamento113_(AnualNormalIngresos)
            ' Effective rate: tax on the month's salary divided by that salary; e.g. 1,200 on
            ' 12,000 gives 0.10.
            Factor = oIMPUESTOS.ISPT / AnualNormalIngresos

            Ingresos = mCONCEPTOS("PGR3").Total
            ' e.g. PGR3 5,000 × 0.10 = 500 becomes 51C's Total.
            IngresosCalculo = Ingresos * Factor

            oConcepto.Total = IngresosCalculo
        Catch ex As Exception : MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual ISR adjustment from concept 51D into 51B and sets 51D's own Total to
    ''' 0. Cap1 is copied even when zero, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '======================================================================================
        Try
            Dim oConcepto As CLS_CONCEPTO
            oConcepto = mCONCEPTOS("51D")
            If oConcepto.Capturado = True Then
                ' If d_51B_AJUSTE_ISPT_ runs afterwards, a non-zero capture on 51B replaces this
                ' value; otherwise it stands.
                mCONCEPTOS("51B").Total = oConcepto.Cap1
                oConcepto.Total = 0
            End If

        Catch ex As Exception : MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 51B from the first non-zero of its Cap1, Cap2, Cap3 without checking Capturado.
    ''' With none, 51B keeps its current Total, such as the value d_51D_AjusteAnualIspt copied in.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '======================================================================================
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Try

            oConceptos = mCONCEPTOS
            '========== calculo si es mensual
            If oConceptos("51B").Cap1 <> 0 Then
                oConceptos("51B").Total = oConceptos("51B").Cap1
            ElseIf oConceptos("51B").Cap2 <> 0 Then
                oConceptos("51B").Total = oConceptos("51B").Cap2
            ElseIf oConceptos("51B").Cap3 <> 0 Then
                oConceptos("51B").Total = oConceptos("51B").Cap3
            End If

        Catch ex As Exception : MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function


End Class
