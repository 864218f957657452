' Computes a worker's tax, credit and net withholding for a payroll period and writes every result
' into the concept collection passed in, keyed by codes such as "PGR1", "IMP1", "CRED", "51" and
' "51A"; the methods return no value. Most routines take the taxable total from "PGR1", add
' month-to-date figures from a second collection, and look up bracket rows through
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS. The tax is then (base − lower limit) × rate + fixed fee,
' and the credit is subtracted from it. A positive net goes to "51" and a negative net to "51A".
' Captured values (Cap1, Cap2, Cap3) replace computed totals at fixed points, and later steps read
' totals written earlier, so the order of the writes matters. Each method catches its own
' exceptions and shows them in a message box, leaving any totals already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO


''' <summary>
''' Takes tax and credit straight from the period's named table (Tabla_Ispt) for this period's
''' "PGR1" total, with no month accumulation or projection. Example: tax 500 and credit 620 give a
''' net of −120, so "51" becomes 0 and "51A" becomes −120.
''' </summary>
Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try
        ' Forzar al compilador de VB a generar la informacion para el Intellisense
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO

        Dim vRetPER As Double
        Dim vCreditoPeriodo As Double
        Dim vISR As Double

        ' The period's taxable base. When it is zero or negative, tax and credit both stay 0.0 and
        ' are written as such below.
        vRetPER = oCONCEPTOS("PGR1").Total
        vCreditoPeriodo = 0.0
        vISR = 0.0

        If vRetPER > 0.0 Then
            ' The table name is trimmed once per call, and the same key is passed to both the tax
            ' lookup and the credit lookup.
            vISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vRetPER)
            vCreditoPeriodo = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vRetPER)
        End If

        oCONCEPTOS("IMP1").Total = vISR
        oCONCEPTOS("CRED").Total = vCreditoPeriodo

        Dim vNTPER As Double = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

        ' When the net is exactly zero, neither branch runs, so "51" and "51A" keep whatever
        ' totals they held before this call.
        If vNTPER > 0.0 Then
            oCONCEPTOS("51").Total = vNTPER
            oCONCEPTOS("51A").Total = 0.0
        ElseIf vNTPER < 0.0 Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = vNTPER
        End If

        ' A captured "51" overrides the computed split. "51A" is cleared, and "51" takes the first
        ' non-zero of Cap1, Cap2 and Cap3. If all three are zero, the computed net stays.
        If oCONCEPTOS("51").Capturado Then
            oCONCEPTOS("51A").Total = 0.0
            If oCONCEPTOS("51").Cap1 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
            ElseIf oCONCEPTOS("51").Cap2 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
            ElseIf oCONCEPTOS("51").Cap3 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
            End If
        End If

        ' Checked after "51", so when both are captured "51A" wins and "51" ends at zero.
        If oCONCEPTOS("51A").Capturado Then
            oCONCEPTOS("51").Total = 0.0
            If oCONCEPTOS("51A").Cap1 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf oCONCEPTOS("51A").Cap2 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf oCONCEPTOS("51A").Cap3 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If
        End If
    Catch ex As Exception
        ' The worker key goes into the message. The exception is swallowed, so totals written
        ' before the failure remain.
        MessageBox.Show("d_51_ISPT_SegunTabla (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
    End Try
End Function

''' <summary>
''' Day-based monthly computation. At month end the whole month's income is taxed and tax already
''' withheld this month is subtracted. In other periods the month's income is projected to
''' DiasProyecta days, taxed, and the tax is scaled back to this period's days.
''' </summary>
Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim vLI As Double, vCF As Double, vEX As Double, VIex As Double, vDL As Double, vDT As Double, vDP As Double, vDA As Double, vDV As Double
    Dim oTRABAJADOR As CLS_TRABAJADORc

    Try
        ' Forzar al compilador de VB a generar la informacion para el Intellisense
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim vISR As Double, vSDL As Double, vMES As Double, vNTPER As Double
        Dim vRTOT As Double
        ' The same projection length is used both to scale the base up and to scale the monthly
        ' tax and credit back down.
        Dim vDiasDeProyeccion As Double = gPARAMS02.DiasProyecta
        Dim vFS As Double

        ' Days counted for this period. Example: DVIG 15 with DAUS 2 and the other counters at
        ' zero gives vDT = 13.
        vDT = oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
        vDT -= oCONCEPTOS("DAUS").Total
        ' The same day count taken from the month's accumulations, so vFS below covers every day
        ' paid in the month including this period.
        vDP = oANUALES("DVIG").AcumuladoMensual + oANUALES("SEPD").AcumuladoMensual + oANUALES("DPEND").AcumuladoMensual + oANUALES("DVAC").AcumuladoMensual + oANUALES("DIASC").AcumuladoMensual
        vDP -= oANUALES("DAUS").AcumuladoMensual

        vFS = vDT + vDP

        ' Without positive income, the Else branch zeroes "IMP1", "SUBS" and "CRED" and the net
        ' split then works on those zeros.
        If oCONCEPTOS("PGR1").Total > 0.0 Then

            If oPERIODO.IsMesFin Then
                ' At month end the base is the real monthly income. It falls to 0.0 when this
                ' period has no counted days.
                vRTOT = IIf(vDT > 0.0, oANUALES("PGR1").AcumuladoMensual + oCONCEPTOS("PGR1").Total, 0.0)
            Else
                ' Outside month end, the month's income so far is turned into a daily rate
                ' over the month's paid days so far and projected to DiasProyecta. For
                ' example, (0 + 4500) / 15 × 30.4 = 9120.
                vRTOT = IIf(vDT > 0.0, ((oANUALES("PGR1").AcumuladoMensual + oCONCEPTOS("PGR1").Total) / (vFS) * vDiasDeProyeccion), 0.0)
            End If

            ' A non-zero capture replaces both the period total and the base. The bracket lookup
            ' then uses the captured figure as is, without projection. Cap1 is checked first, then
            ' Cap2, then Cap3.
            If oCONCEPTOS("PGR1").Cap1 <> 0.0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                vRTOT = oCONCEPTOS("PGR1").Total
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0.0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                vRTOT = oCONCEPTOS("PGR1").Total
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0.0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                vRTOT = oCONCEPTOS("PGR1").Total
            End If

            ' All three rows are looked up for the same base. Only the 113 row (tax) and the 115
            ' row (credit) are read in this method.
            Dim oTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vRTOT)
            Dim oTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vRTOT)
            Dim oTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vRTOT)

            vLI = oTABLA113.LimiteInferior
            vCF = oTABLA113.CuotaFija
            vEX = oTABLA113.Excedente / 100.0
            ' Example: base 9120, lower limit 8000, fixed fee 600 and rate 20 (percent, hence the
            ' /100 above) give (1120 × 0.20) + 600 = 824.
            vISR = ((vRTOT - vLI) * vEX) + vCF

            ' At month end the tax already withheld this month is subtracted. Otherwise the
            ' monthly tax becomes a daily rate over the projection days times the period's days,
            ' e.g. 824 / 30.4 × 15 ≈ 406.58.
            If oPERIODO.IsMesFin Then
                vISR -= oANUALES("IMP1").AcumuladoMensual
            Else
                vISR = (vISR / vDiasDeProyeccion) * vDT
            End If

            oCONCEPTOS("IMP1").Total = vISR
            ' A captured "IMP1" takes Cap1 only, even when Cap1 is zero.
            If oCONCEPTOS("IMP1").Capturado Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
            End If

            ' "SUBS" is reset on every run with income, because this method computes no amount for
            ' it.
            oCONCEPTOS("SUBS").Total = 0.0

            ' Subsidio
            vSDL = oTABLA115.CuotaFija

            ' At month end, the credit still due (table fixed amount minus credit already given
            ' this month) is spread over the period's calendar days. Example: (400 − 150) / 30 ×
            ' 15 = 125.
            If oPERIODO.IsMesFin Then
                vSDL -= oANUALES("CRED").AcumuladoMensual
                vSDL = vSDL / oPERIODO.Dias * vDT
            Else
                vSDL = (vSDL / vDiasDeProyeccion) * vDT
            End If

            oCONCEPTOS("CRED").Total = vSDL
            ' As with "IMP1", a captured credit takes Cap1 only.
            If oCONCEPTOS("CRED").Capturado Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            End If

        Else
            oCONCEPTOS("IMP1").Total = 0.0
            oCONCEPTOS("SUBS").Total = 0.0
            oCONCEPTOS("CRED").Total = 0.0
        End If

        ' Both totals read here may already be captured overrides, so the split reflects captures
        ' as well as computed values.
        vMES = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
        If vMES > 0.0 Then
            oCONCEPTOS("51").Total = vMES
            oCONCEPTOS("51A").Total = 0.0
        ElseIf vMES < 0.0 Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = vMES
        End If

        ' A negative tax, for example when more was withheld this month than the month's
        ' recomputed tax, is moved as a positive amount to "800" and both net concepts are
        ' cleared. Example: "IMP1" −50 gives "800" = 50.
        If oCONCEPTOS("IMP1").Total < 0.0 Then
            oCONCEPTOS("800").Total = oCONCEPTOS("IMP1").Total * -1.0
            oCONCEPTOS("51").Total = 0.0

            oCONCEPTOS("51A").Total = 0.0
        End If

        ' Here the captured nets use Cap1 only and do not fall through to Cap2 or Cap3. "51A" is
        ' checked last, so it wins if both are captured.
        If oCONCEPTOS("51").Capturado Then
            oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
            oCONCEPTOS("51A").Total = 0.0
        End If

        If oCONCEPTOS("51A").Capturado Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISR_ (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
    End Try
End Function
''' <summary>
''' Projects by number of periods left in the month. The period's income is multiplied by the
''' remaining periods, including this one, and added to the month's accumulated income. The month's
''' tax and credit, less what has already been given, are then split evenly over those remaining
''' periods.
''' </summary>
Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try
        ' Forzar al compilador de VB a generar la informacion para el Intellisense
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES


        Dim vLI As Double, vCF As Double, vEX As Double
        Dim vISR As Double, vSDL As Double, vMES As Double
        Dim vRTOT As Double

        Dim oTabla113 As CLS_TABLAS_IMPUESTOS
        Dim oTabla114 As CLS_TABLAS_IMPUESTOS
        Dim oTabla115 As CLS_TABLAS_IMPUESTOS

        ' Example: 4 periods in the month, current sequence 2, gives 3 periods to project. The
        ' floor of 1 keeps the later divisions from reaching zero or a negative count.
        Dim vPERIODOSAPROYECTAR As Integer = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
        If vPERIODOSAPROYECTAR <= 0 Then
            vPERIODOSAPROYECTAR = 1
        End If

        ' A captured "PGR1" is taken as the monthly base directly, without projection or
        ' accumulation.
        If oCONCEPTOS("PGR1").Capturado Then
            oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
            vRTOT = oCONCEPTOS("PGR1").Total
        Else
            ' Example: 2000 × 3 + 2000 already accumulated = 8000 monthly base.
            vRTOT = oCONCEPTOS("PGR1").Total * vPERIODOSAPROYECTAR + oANUALES("PGR1").AcumuladoMensual
        End If

        ' Tested after the capture, so a captured Cap1 of zero also leads to the zero branch.
        If oCONCEPTOS("PGR1").Total > 0.0 Then
            oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vRTOT)
            oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vRTOT)
            oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vRTOT)

            ' ISR
            If oCONCEPTOS("IMP1").Capturado Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
            Else
                vLI = oTabla113.LimiteInferior
                vCF = oTabla113.CuotaFija
                vEX = oTabla113.Excedente / 100.0
                vISR = ((vRTOT - vLI) * vEX) + vCF
                ' Tax still due for the month after subtracting what has already been withheld.
                oCONCEPTOS("IMP1").Total = vISR - oANUALES("IMP1").AcumuladoMensual
            End If

            If oCONCEPTOS("CRED").Capturado Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            Else
                ' Subsidio
                vSDL = oTabla115.CuotaFija
                ' Credit still due for the month after subtracting credit already given.
                oCONCEPTOS("CRED").Total = vSDL - oANUALES("CRED").AcumuladoMensual
            End If

            ' The division also applies to captured "IMP1" and "CRED", so a captured value is
            ' handled as a monthly amount and split over the remaining periods. Example: 900 / 3 =
            ' 300 this period.
            oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Total / vPERIODOSAPROYECTAR
            oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Total / vPERIODOSAPROYECTAR

        Else
            oCONCEPTOS("IMP1").Total = 0.0
            oCONCEPTOS("CRED").Total = 0.0
            ' "SUBS" is cleared only in this branch. With income, it keeps its prior total.
            oCONCEPTOS("SUBS").Total = 0.0
        End If

        vMES = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

        If vMES > 0.0 Then
            oCONCEPTOS("51").Total = vMES
            oCONCEPTOS("51A").Total = 0.0
        ElseIf vMES < 0.0 Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = vMES
        End If
        ' The captured net takes the first non-zero Cap, and the opposite concept is cleared
        ' afterwards. "51A" is checked last and so prevails if both are captured.
        If oCONCEPTOS("51").Capturado Then
            If oCONCEPTOS("51").Cap1 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
            ElseIf oCONCEPTOS("51").Cap2 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
            ElseIf oCONCEPTOS("51").Cap3 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
            End If
            oCONCEPTOS("51A").Total = 0.0
        End If
        If oCONCEPTOS("51A").Capturado Then
            If oCONCEPTOS("51A").Cap1 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf oCONCEPTOS("51A").Cap2 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf oCONCEPTOS("51A").Cap3 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If
            oCONCEPTOS("51").Total = 0.0
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_Proyecta (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
    End Try
End Function

''' <summary>
''' Day-based projection in which each period is 7 days for "SEMANAL" and 15 for any other category.
''' The base is this period's income plus the month's accumulated income plus SueldoDiario times the
''' days of the later periods. The month's tax and credit, less amounts already given, are then
''' prorated by this period's days outside month end, or taken whole at month end.
''' </summary>
Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try
        ' Forzar al compilador de VB a generar la informacion para el Intellisense
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim vLI As Double, vCF As Double, vEX As Double
        Dim vISR As Double, vSDL As Double, vMES As Double
        Dim vRTOT As Double

        Dim oTabla113 As CLS_TABLAS_IMPUESTOS
        Dim oTabla114 As CLS_TABLAS_IMPUESTOS
        Dim oTabla115 As CLS_TABLAS_IMPUESTOS


        ' Same remaining-period count as in the count-based projection, held as Double for the day
        ' arithmetic below.
        Dim vPERIODOSAPROYECTAR As Double = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
        If vPERIODOSAPROYECTAR <= 0.0 Then
            vPERIODOSAPROYECTAR = 1.0
        End If

        Dim vSueldoPerDVIGDPEND As Double
        Dim vdiasacumulados As Integer
        Dim vDiasSemana As Integer = IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)
        ' Days of the later periods, excluding this one, and 0 at month end. Example: weekly, 4
        ' periods, current 2 gives 3 × 7 − 7 = 14.
        Dim vDiasPrioresPorProyectar As Double = IIf(oPERIODO.IsMesFin, 0, vPERIODOSAPROYECTAR * vDiasSemana)
        If vDiasPrioresPorProyectar > 0.0 Then vDiasPrioresPorProyectar -= vDiasSemana

        ' Days of the remaining periods including this one, used as the proration divisor. It is
        ' 21 in the same example.
        Dim vdiaspergravable As Double = IIf(oPERIODO.IsMesFin, 0, vPERIODOSAPROYECTAR * vDiasSemana)
        ' Nominal days in the month, e.g. 4 × 7 = 28. It is used only to scale a negative net at
        ' month end.
        Dim vdiasmensuales As Integer = oPERIODO.SecuenciasMes * vDiasSemana

        ' Calculo de acumulados
        vSueldoPerDVIGDPEND = 0.0 + oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DVAC").Total
        ' vSueldoPerDVIGDPEND holds this period's DVIG + SEPD + DVAC days. vdiasacumulados adds
        ' the month's accumulated days for the same counters and, being Integer, rounds the sum.
        vdiasacumulados = vSueldoPerDVIGDPEND + oANUALES("DVIG").AcumuladoMensual + oANUALES("SEPD").AcumuladoMensual + oANUALES("DVAC").AcumuladoMensual

        If oCONCEPTOS("PGR1").Capturado Then
            oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
            vRTOT = oCONCEPTOS("PGR1").Total
        Else
            ' Example: 1400 this period + 1400 accumulated + 200 daily × 14 projected days = 5600
            ' monthly base.
            vRTOT = oCONCEPTOS("PGR1").Total + oANUALES("PGR1").AcumuladoMensual + (oTRABAJADOR.SueldoDiario * vDiasPrioresPorProyectar)
        End If

        If oCONCEPTOS("PGR1").Total > 0.0 Then
            oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vRTOT)
            oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vRTOT)
            oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vRTOT)

            ' ISR 
            If oCONCEPTOS("IMP1").Capturado Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
            Else
                vLI = oTabla113.LimiteInferior
                vCF = oTabla113.CuotaFija
                vEX = oTabla113.Excedente / 100
                vISR = ((vRTOT - vLI) * vEX) + vCF

                ' Categories other than "SEMANAL" and "QUINCENAL" leave "IMP1" at its prior total
                ' when it is not captured.
                If oPERIODO.Categoria = "SEMANAL" Then
                    If oPERIODO.IsMesFin Then
                        ' When no days are counted this month, the tax is set to 0.0 instead of
                        ' being computed.
                        If vdiasacumulados + vSueldoPerDVIGDPEND = 0.0 Then
                            oCONCEPTOS("IMP1").Total = 0.0
                        Else
                            oCONCEPTOS("IMP1").Total = vISR - oANUALES("IMP1").AcumuladoMensual
                        End If
                    Else
                        If ((vdiasacumulados + vSueldoPerDVIGDPEND) = 0.0) Then
                            oCONCEPTOS("IMP1").Total = 0.0
                        Else
                            ' Outside month end, the tax still due becomes a daily rate over the
                            ' remaining days, times this period's days. Example: (600 − 150) / 21
                            ' × 7 = 150.
                            oCONCEPTOS("IMP1").Total = ((vISR - oANUALES("IMP1").AcumuladoMensual) / vdiaspergravable * vSueldoPerDVIGDPEND)
                        End If
                    End If
                End If

                If oPERIODO.Categoria = "QUINCENAL" Then
                    If oPERIODO.IsMesFin Then
                        If vdiasacumulados + vSueldoPerDVIGDPEND = 0.0 Then
                            oCONCEPTOS("IMP1").Total = 0.0
                        Else
                            oCONCEPTOS("IMP1").Total = vISR - oANUALES("IMP1").AcumuladoMensual
                        End If
                    Else
                        If ((vdiasacumulados + vSueldoPerDVIGDPEND) = 0.0) Then
                            oCONCEPTOS("IMP1").Total = 0.0
                        Else
                            ' The month's tax over the remaining days times this period's days.
                            ' Example: 900 / 30 × 15 = 450.
                            oCONCEPTOS("IMP1").Total = vISR / vdiaspergravable * vSueldoPerDVIGDPEND
                        End If
                    End If
                End If
            End If


            ' Subsidio

            If oCONCEPTOS("CRED").Capturado Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            Else
                vSDL = oTabla115.CuotaFija
                ' When the table row gives no credit, no new credit is computed. Instead, any
                ' credit already given this month is reversed as a negative "CRED". Example: 120
                ' accumulated gives "CRED" −120, which raises the net by 120.
                If vSDL > 0.0 Then
                    If oPERIODO.Categoria = "SEMANAL" Then
                        If oPERIODO.IsMesFin Then
                            If vdiasacumulados + vSueldoPerDVIGDPEND = 0.0 Then
                                oCONCEPTOS("CRED").Total = 0.0
                            Else
                                oCONCEPTOS("CRED").Total = vSDL - oANUALES("CRED").AcumuladoMensual
                            End If
                        Else
                            If (vdiasacumulados + vSueldoPerDVIGDPEND) = 0.0 Then
                                oCONCEPTOS("CRED").Total = 0.0
                            Else
                                ' Same proration as the weekly tax: the credit still due over the
                                ' remaining days, times this period's days.
                                oCONCEPTOS("CRED").Total = ((vSDL - oANUALES("CRED").AcumuladoMensual) / vdiaspergravable * vSueldoPerDVIGDPEND)
                            End If
                        End If
                    End If
                    If oPERIODO.Categoria = "QUINCENAL" Then
                        If oPERIODO.IsMesFin Then
                            If vdiasacumulados + vSueldoPerDVIGDPEND = 0.0 Then
                                oCONCEPTOS("CRED").Total = 0.0
                            Else
                                oCONCEPTOS("CRED").Total = vSDL - oANUALES("CRED").AcumuladoMensual
                            End If
                        Else
                            If (vdiasacumulados + vSueldoPerDVIGDPEND) = 0.0 Then
                                oCONCEPTOS("CRED").Total = 0.0
                            Else
                                oCONCEPTOS("CRED").Total = vSDL / vdiaspergravable * vSueldoPerDVIGDPEND
                            End If
                        End If
                    End If
                Else
                    oCONCEPTOS("CRED").Total = 0.0
                    If oANUALES("CRED").AcumuladoMensual > 0.0 Then
                        oCONCEPTOS("CRED").Total = oANUALES("CRED").AcumuladoMensual * -1.0
                    End If
                End If

            End If
        Else
            oCONCEPTOS("IMP1").Total = 0.0
            oCONCEPTOS("CRED").Total = 0.0
        End If
        vMES = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
        If vMES > 0.0 Then
            oCONCEPTOS("51").Total = vMES
            oCONCEPTOS("51A").Total = 0.0
        ElseIf vMES < 0.0 Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = vMES
        End If

        ' Outside month end a negative net is not paid out. Both nets are cleared and "CRED" is
        ' set equal to "IMP1", so their difference is zero.
        If Not oPERIODO.IsMesFin And oCONCEPTOS("51A").Total <> 0.0 Then
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = 0.0
            oCONCEPTOS("CRED").Total = oCONCEPTOS("IMP1").Total
        End If

        ' At month end a negative net is scaled by the days actually paid in the month over the
        ' nominal days. Example: −280 / 28 × 14 = −140.
        If oPERIODO.IsMesFin And oCONCEPTOS("51A").Total < 0.0 Then
            oCONCEPTOS("51A").Total = (oCONCEPTOS("51A").Total / vdiasmensuales * (oANUALES("DVIG").AcumuladoMensual + oANUALES("SEPD").AcumuladoMensual + vSueldoPerDVIGDPEND))
        End If

        ' Captures apply last and override everything above. "51A" is checked after "51", so it
        ' prevails if both are captured.
        If oCONCEPTOS("51").Capturado Then
            If oCONCEPTOS("51").Cap1 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
            ElseIf oCONCEPTOS("51").Cap2 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
            ElseIf oCONCEPTOS("51").Cap3 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
            End If
            oCONCEPTOS("51A").Total = 0.0
        End If
        If oCONCEPTOS("51A").Capturado Then
            If oCONCEPTOS("51A").Cap1 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf oCONCEPTOS("51A").Cap2 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf oCONCEPTOS("51A").Cap3 <> 0.0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If
            oCONCEPTOS("51").Total = 0.0
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
    End Try
End Function
''' <summary>
''' Single-period computation with no month accumulation. This period's income is turned into a
''' daily amount over DNOM + DPEND days and projected to 30.4166 days. Tax, subsidy and credit are
''' computed on that monthly figure and each is scaled back to the period's days.
''' </summary>
Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try
        ' Forzar al compilador de VB a generar la informacion para el Intellisense
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO


        Dim vLI As Double, vCF As Double, vEX As Double, VIex As Double
        Dim vLIS As Double, vCFS As Double, vSUB As Double
        Dim vISR As Double, vSDL As Double, vMES As Double
        Dim vRTOT As Double, vXVacR As Double
        Dim vDiasProyecta As Double = gPARAMS02.DiasProyecta
        ' Overwrites the parameter value read on the previous line, so every scaling below uses
        ' the fixed value.
        vDiasProyecta = 30.4166

        Dim oTabla113 As CLS_TABLAS_IMPUESTOS
        Dim oTabla114 As CLS_TABLAS_IMPUESTOS
        Dim oTabla115 As CLS_TABLAS_IMPUESTOS

        vXVacR = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total
        ' Example: 3000 over 15 days is 200 a day × 30.4166 ≈ 6083.32 monthly base.
        vRTOT = (oCONCEPTOS("PGR1").Total / vXVacR) * vDiasProyecta

        ' Captures here are detected only by a non-zero Cap, without checking Capturado.
        If oCONCEPTOS("PGR1").Cap1 <> 0.0 Then
            oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
            vRTOT = (oCONCEPTOS("PGR1").Total / vXVacR) * vDiasProyecta
        ElseIf oCONCEPTOS("PGR1").Cap2 <> 0.0 Then
            oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
            vRTOT = (oCONCEPTOS("PGR1").Total / vXVacR) * vDiasProyecta
        ElseIf oCONCEPTOS("PGR1").Cap3 <> 0.0 Then
            oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
            vRTOT = (oCONCEPTOS("PGR1").Total / vXVacR) * vDiasProyecta
        End If

        oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vRTOT)
        oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vRTOT)
        oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vRTOT)

        ' ISR 
        vLI = oTabla113.LimiteInferior
        vCF = oTabla113.CuotaFija
        vEX = oTabla113.Excedente / 100.0
        vISR = ((vRTOT - vLI) * vEX) + vCF

        ' The monthly tax is converted back to this period's days.
        oCONCEPTOS("IMP1").Total = ((vISR / vDiasProyecta) * vXVacR)

        If oCONCEPTOS("IMP1").Capturado Then
            If oCONCEPTOS("IMP1").Cap1 <> 0.0 Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
            ElseIf oCONCEPTOS("IMP1").Cap2 <> 0.0 Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
            ElseIf oCONCEPTOS("IMP1").Cap3 <> 0.0 Then
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
            End If
        End If

        ' Subsidio
        vLIS = oTabla114.LimiteInferior
        vCFS = oTabla114.CuotaFija
        VIex = oTabla114.Excedente / 100.0

        ' The subsidy line takes the 114 row's rate times the 113 row's rate on the excess over
        ' the 114 lower limit, plus the 114 fixed amount. Multiplying by FactorSubcidio gives
        ' "SUBS", and the remainder goes to "SUBN". Example: unfactored 100 with factor 0.6 gives
        ' a monthly "SUBS" of 60 and "SUBN" of 40, both prorated.
        vSUB = ((vRTOT - vLIS) * vEX * VIex + vCFS) * gPARAMS02.FactorSubcidio
        oCONCEPTOS("SUBS").Total = vSUB / vDiasProyecta * vXVacR
        oCONCEPTOS("SUBN").Total = ((vRTOT - vLIS) * vEX * VIex + vCFS - vSUB) / vDiasProyecta * vXVacR


        ' Credito
        vSDL = oTabla115.CuotaFija
        oCONCEPTOS("CRED").Total = vSDL / vDiasProyecta * vXVacR
        ' As with "PGR1", the credit override depends only on a non-zero Cap value.
        If oCONCEPTOS("CRED").Cap1 <> 0.0 Then
            oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
        ElseIf oCONCEPTOS("CRED").Cap2 <> 0.0 Then
            oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2
        ElseIf oCONCEPTOS("CRED").Cap3 <> 0.0 Then
            oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3
        End If

        ' Both "SUBS" and "CRED" reduce the tax here. Because the Else branch also catches zero, a
        ' zero net writes 0.0 to "51A" instead of leaving its prior total.
        vMES = oCONCEPTOS("IMP1").Total - (oCONCEPTOS("SUBS").Total + oCONCEPTOS("CRED").Total)
        If vMES > 0.0 Then
            oCONCEPTOS("51").Total = vMES

            oCONCEPTOS("51A").Total = 0.0
        Else
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("51A").Total = vMES
        End If

        ' Unlike the other methods, a captured "51" does not clear "51A".
        If oCONCEPTOS("51").Capturado Then
            If oCONCEPTOS("51").Cap1 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
            ElseIf oCONCEPTOS("51").Cap2 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
            ElseIf oCONCEPTOS("51").Cap3 <> 0.0 Then
                oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
            End If
        End If

        ' This override runs whenever any "51A" Cap is non-zero, without checking Capturado, and
        ' it does not clear "51".
        If oCONCEPTOS("51A").Cap1 <> 0.0 Then
            oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
        ElseIf oCONCEPTOS("51A").Cap2 <> 0.0 Then
            oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
        ElseIf oCONCEPTOS("51A").Cap3 <> 0.0 Then
            oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_SA_ (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
    End Try
End Function

''' <summary>
''' Computes tax on the extra-income concepts "30", "21" and "29" when their Reglamento is 86. Each
''' taxable amount is spread to a 30-day share (÷ 365 × 30). The tax on salary plus that share,
''' minus the tax on salary alone, gives a marginal rate, and that rate is applied to the whole
''' taxable amount. The three results add into "51B".
''' </summary>
Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oISR As New CLS_IMPUESTOS
    Dim oISR_EX30 As New CLS_IMPUESTOS
    Dim oISR_EX21 As New CLS_IMPUESTOS
    Try
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim vNDEX30 As Double, vNDEX21 As Double
        Dim vNDEXPROM30 As Double, vNDEXPROM21 As Double
        Dim vNDIAS As Integer

        Dim vISPT_30 As Double, vISPT_21 As Double, vISPT_29 As Double
        Dim vBNOGRA As Double, vISPT_SP30 As Double, vTX As Double
        Dim vBNOGRA30 As Double
        Dim vBNOGRA21 As Double


        ' oISR keeps the tax on 30 days of salary alone, and each section below compares against
        ' it.
        vNDIAS = 30
        vBNOGRA = mTRABAJADOR.SueldoDiario * vNDIAS
        oISR.CalculoReglamento113SinSubsEmp_(vBNOGRA)

        ' ======================================================================================================
        ' Calculo del ISR de los conceptos de 30/378
        ' ======================================================================================================
        If oCONCEPTOS("30").Reglamento = 86 Then
            ' A captured "51B" supplies this part directly. Otherwise a captured "51D" supplies it
            ' only when its Cap3 is 1, and the result stays 0 in every other captured "51D" case.
            If oCONCEPTOS("51B").Capturado Then
                vISPT_30 = oCONCEPTOS("51B").Cap1
            Else
                If oCONCEPTOS("51D").Capturado Then
                    If oCONCEPTOS("51D").Cap3 = 1.0 Then
                        vISPT_30 = oCONCEPTOS("51D").Cap1
                    End If
                Else
                    ' Example: "30" total 7300 minus exempt 1825 is 5475, and 5475 / 365 × 30 =
                    ' 450. If the tax rises by 90, the rate is 0.2 and the tax is 5475 × 0.2 =
                    ' 1095.
                    vNDEX30 = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                    vNDEXPROM30 = vNDEX30 / 365.0 * vNDIAS
                    vBNOGRA30 = vBNOGRA + vNDEXPROM30
                    oISR_EX30.CalculoReglamento113SinSubsEmp_(vBNOGRA30)
                    vTX = oISR_EX30.ISPT - oISR.ISPT
                    ' The zero test keeps the rate division from running when there is no taxable
                    ' amount.
                    If vNDEXPROM30 <> 0.0 Then
                        vISPT_SP30 = (vTX / vNDEXPROM30)
                        vISPT_30 = (vNDEX30) * vISPT_SP30
                    Else
                        vISPT_30 = 0.0
                    End If
                End If
            End If
        Else
            vISPT_30 = 0.0
        End If

        ' ======================================================================================================
        ' Calculo del ISR de los conceptos de 21/372
        ' ======================================================================================================
        If oCONCEPTOS("21").Reglamento = 86 Then
            ' Same steps as for "30", but with no capture shortcut. vTX and vISPT_SP30 are reused.
            vNDEX21 = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
            vNDEXPROM21 = vNDEX21 / 365.0 * vNDIAS
            vBNOGRA21 = vBNOGRA + vNDEXPROM21
            oISR_EX21.CalculoReglamento113SinSubsEmp_(vBNOGRA21)
            vTX = oISR_EX21.ISPT - oISR.ISPT
            If vNDEXPROM21 <> 0.0 Then
                vISPT_SP30 = (vTX / vNDEXPROM21)
                vISPT_21 = (vNDEX21) * vISPT_SP30
            Else
                vISPT_21 = 0.0
            End If

        Else
            vISPT_21 = 0.0
        End If

        ' ======================================================================================================
        ' Calculo del ISR de los conceptos de 29
        ' ======================================================================================================
        If oCONCEPTOS("29").Reglamento = 86 Then
            ' "29" has no exempt part subtracted. oISR_EX21 is recalculated with the new base, so
            ' its earlier result is replaced.
            vNDEX21 = oCONCEPTOS("29").Total
            vNDEXPROM21 = vNDEX21 / 365.0 * vNDIAS
            vBNOGRA21 = vBNOGRA + vNDEXPROM21
            oISR_EX21.CalculoReglamento113SinSubsEmp_(vBNOGRA21)
            vTX = oISR_EX21.ISPT - oISR.ISPT
            If vNDEXPROM21 <> 0.0 Then
                vISPT_SP30 = (vTX / vNDEXPROM21)
                vISPT_29 = (vNDEX21) * vISPT_SP30
            Else
                vISPT_29 = 0.0
            End If
        Else
            vISPT_29 = 0.0
        End If


        ' If "51B" is captured, Cap1 becomes its total and the computed sum is not used. Otherwise
        ' a negative sum is clamped to zero.
        If oCONCEPTOS("51B").Capturado Then
            oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
        Else
            oCONCEPTOS("51B").Total = vISPT_30 + vISPT_21 + vISPT_29
            If oCONCEPTOS("51B").Total < 0.0 Then oCONCEPTOS("51B").Total = 0.0
        End If
        ' Runs after "51B" is set, so in these special periods "51B" survives while the regular
        ' tax, credit and nets are cleared.
        If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
            oCONCEPTOS("51A").Total = 0.0
            oCONCEPTOS("51").Total = 0.0
            oCONCEPTOS("IMP1").Total = 0.0
            oCONCEPTOS("CRED").Total = 0.0
        End If


    Catch ex As Exception
        MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
    End Try
End Function

''' <summary>
''' Sets "51C" to "PGR3" times the effective tax rate on one calendar month of salary. Example:
''' SueldoDiario 300 × 31 days = 9300. Tax 930 gives a factor of 0.1, so a "PGR3" of 2000 yields
''' 200.
''' </summary>
Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Dim vDIAS As Integer
    Dim vBNOGRA As Double
    Dim vPGR As Double
    Dim vFACTOR As Double = 0.0
    Dim vISR As Double
    Dim oISR As New CLS_IMPUESTOS

    Try
        Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
        ' A captured "51C" takes the first non-zero Cap, or 0.0 when all three are zero.
        If oCONCEPTO.Capturado Then
            If oCONCEPTO.Cap1 <> 0.0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
            ElseIf oCONCEPTO.Cap2 <> 0.0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap2
            ElseIf oCONCEPTO.Cap3 <> 0.0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap3
            Else
                oCONCEPTO.Total = 0.0
            End If

        Else

            ' The month length comes from the period's start date, so it is 28 to 31.
            vDIAS = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            vBNOGRA = mTRABAJADOR.SueldoDiario * vDIAS
            oISR.CalculoReglamento113_(vBNOGRA)
            vFACTOR = (oISR.ISPT / vBNOGRA)

            vPGR = mCONCEPTOS("PGR3").Total

            vISR = vPGR * vFACTOR
            oCONCEPTO.Total = vISR

        End If
    Catch ex As Exception
        MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
    End Try
End Function

''' <summary>
''' Acts only when "51D" is captured. A Cap3 of 0 copies Cap1 into the total, and any other Cap3
''' sets a total of 0.01. The computation for Reglamento 86 reads "51D" Cap1 only when Cap3 is 1.
''' </summary>
Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
        Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
        If oCONCEPTO.Capturado Then
            If oCONCEPTO.Cap3 = 0.0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
            Else
                oCONCEPTO.Total = 0.01
            End If
        End If

    Catch ex As Exception
        MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
    End Try
End Function

''' <summary>
''' Takes the first non-zero Cap of "51B" without checking Capturado. With all three zero the total
''' is left as is. The computation for Reglamento 86 also writes "51B", so whichever of the two runs
''' later decides the value.
''' </summary>
Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        If oCONCEPTOS("51B").Cap1 <> 0.0 Then
            oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
        ElseIf oCONCEPTOS("51B").Cap2 <> 0.0 Then
            oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap2
        ElseIf oCONCEPTOS("51B").Cap3 <> 0.0 Then
            oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap3
        End If
    Catch ex As Exception
        MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
    End Try
End Function

''' <summary>
''' When "51C" is not captured, each saved balance for "51C" contributes the smaller of its discount
''' and its balance, and records what is left. Example: balance 500, discount 200 adds 200 and
''' leaves 300. Balance 150, discount 200 adds 150 and leaves 0.
''' </summary>
Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Dim vSAL As CLS_SALDOS
    Dim vSAL2 As Double
    Try

        ' A captured "51C" takes Cap1 only, and 0.0 when Cap1 is zero.
        If mCONCEPTOS("51C").Capturado Then
            If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
            Else
                mCONCEPTOS("51C").Total = 0.0
            End If

        Else
            If Not mSALDOS Is Nothing Then
                For Each vSAL In mSALDOS
                    If vSAL.ClaveConcepto = "51C" Then
                        vSAL2 = vSAL.Saldo - vSAL.Descuento
                        ' The total accumulates with +=, so it builds on whatever "51C" already
                        ' held. Several matching balances add up, while Saldo keeps only the last
                        ' one's remainder.
                        mCONCEPTOS("51C").Total += IIf(vSAL2 > 0.0, vSAL.Descuento, vSAL.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(vSAL2 > 0.0, vSAL2, 0.0)
                    End If
                Next
            End If

        End If

    Catch ex As Exception
        MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
    End Try

End Function

End Class
