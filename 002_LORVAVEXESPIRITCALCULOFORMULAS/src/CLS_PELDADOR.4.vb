' Computes a worker's per-period withholding amounts by reading and writing the Total of entries
' in a concept collection keyed by code strings such as "PGR1", "IMP1", "CRED", "51" and "51A".
' The "51" methods are alternative ways to one net figure: they build a monthly base, price it on
' bracket table 113 as (base − LimiteInferior) × Excedente% + CuotaFija, take a credit from table
' 115's CuotaFija, and put a positive difference in "51" or a negative one in "51A". The other
' methods fill "51B", "51C" and "51D". Most methods let manual captures override computed totals,
' and every method shows any exception in a message box and swallows it, leaving the collection
' partly updated.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELDADOR 'PLUGS Y FORMULAS CALCULOS "F"

    Implements I_FORMULARIO

    ''' <summary>
    ''' Month-start variant: the net is either taken from a "51" capture or derived from PGR1. At
    ''' month start the period's PGR1 is scaled up to a 30.4166-day month; otherwise the
    ''' PGR1_anterior held on the worker is added. The resulting IMP1 and CRED are brought back to
    ''' the period, and their difference fills "51" or "51A".
    ''' </summary>
    Public Overridable Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasPagoPenSub As Double
        Dim CreditoPorrcDias As Double
        Dim CreditoPorrcDiasCausados As Double
        Dim TotalDiasPagados As Double
        Dim LocalDiasTrabajados As Double

        Dim pSUELDO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dSueldoMinimo As Double
        Dim dSubsidio As Double
        Dim dSubsidioCausados As Double
        Dim dSueldoMinCausados As Double
        Dim dImpuesto As Double
        Dim oTabla As System.Data.DataTable
        Dim dCredito As Double
        Dim dCreditoCausados As Double
        Dim dImpuestoS As Double
        Dim dImpuestoCausados As Double
        Dim dImpuestoNeto As Double
        Dim dImpuestoNetoMensual As Double
        Dim dLimiteInferior As Double
        Dim dExcedentedeLimite As Double
        Dim dCuotaFija As Double
        Dim FILA As Object
        Dim oTablaS As CLS_TABLAS_IMPUESTOS
        Dim oTablaSUB As CLS_TABLAS_IMPUESTOS
        Dim oTablaCRED As CLS_TABLAS_IMPUESTOS
        Dim mCTE As Double
        Dim mLI As Double
        Dim mCF As Double
        Dim mEXD As Double
        Dim pPERIODO As CLS_PERIODO
        Dim DiasIMssTotal As Double
        Dim VacacionesAFavor As Double
        Dim SubsidioAcumulado As Double
        Dim CreditoAcumulado As Double
        Dim DiasSubsidioCausados As Double
        Dim DiasCreditoCausados As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc

        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO  'CAPTURADOS MANUALMENTE
            ' A captured "51" short-circuits everything: the first nonzero of Cap1, Cap2, Cap3
            ' becomes the total. If all three are zero, the total already in the collection is
            ' kept and nothing is recalculated.
            If pCONCEPTOS("51").Capturado = True Then
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf (pCONCEPTOS("51").Cap2 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf (pCONCEPTOS("51").Cap3 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
            Else

                ' Period days used to scale between period and month; if they sum to zero, the
                ' month-start base falls to 0 rather than dividing by zero.
                DiasIMssTotal = pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total + pCONCEPTOS("DICG").Total
                DiasCreditoCausados = pTRABAJADOR.DVIG_anterior + pTRABAJADOR.DIAS_anterior + pTRABAJADOR.DPEND_anterior
                If pPERIODO.IsMesInicio = True Then
                    If DiasIMssTotal > 0 Then   'Calculo del Credito
                        ' E.g. PGR1 5000 over 15 days gives 5000 / 15 × 30.4166 ≈ 10138.87 as the
                        ' monthly base.
                        dSubsidio = pCONCEPTOS("PGR1").Total / DiasIMssTotal * 30.4166
                    Else
                        dSubsidio = 0
                    End If
                Else
                    ' Outside month start the base is cumulative: this period's PGR1 plus the
                    ' PGR1_anterior carried on the worker, with no day scaling.
                    dSubsidio = pCONCEPTOS("PGR1").Total + pTRABAJADOR.PGR1_anterior
                End If
                'Capturado
                If pCONCEPTOS("PGR1").Capturado = True Then
                    If pCONCEPTOS("PGR1").Cap1 <> 0 Then
                        pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                    ElseIf (pCONCEPTOS("PGR1").Cap2 <> 0) Then
                        pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap2
                    ElseIf (pCONCEPTOS("PGR1").Cap3 <> 0) Then
                        pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap3
                    End If
                    ' A captured PGR1 replaces the total, and the base is rebuilt with the 30.4166
                    ' scaling whether or not this is the month start; with zero days the base is
                    ' 0.
                    dSubsidio = If(DiasIMssTotal > 0, pCONCEPTOS("PGR1").Total / DiasIMssTotal * 30.4166, 0)
                End If
                ' The 113 row gives the tax bracket and the 115 row the credit. Both are chosen by
                ' the same base, so a PGR1 capture above moves both.
                oTablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSubsidio)
                oTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSubsidio)
                oTablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSubsidio)

                dLimiteInferior = oTablaS.LimiteInferior
                dCuotaFija = oTablaS.CuotaFija
                mEXD = oTablaS.Excedente / 100
                ' Bracket formula: with base 10000, LimiteInferior 8000, Excedente 20 and
                ' CuotaFija 500, the monthly tax is 2000 × 0.20 + 500 = 900.
                dImpuesto = (dSubsidio - dLimiteInferior) * mEXD + dCuotaFija

                If pPERIODO.IsMesInicio = True Then
                    ' At month start the monthly tax is cut back to the period's days, e.g. 900 /
                    ' 30.4166 × 15 ≈ 443.82. Otherwise the IMP1_anterior on the worker is
                    ' subtracted, so only the increment is charged.
                    pCONCEPTOS("IMP1").Total = dImpuesto / 30.4166 * DiasIMssTotal
                Else
                    pCONCEPTOS("IMP1").Total = dImpuesto - pTRABAJADOR.IMP1_anterior
                End If

                ' The credit is the bracket's fixed amount, not a formula, and gets the same
                ' month-start proration or previous-amount subtraction as IMP1.
                dCreditoCausados = oTablaCRED.CuotaFija
                If pPERIODO.IsMesInicio = True Then
                    pCONCEPTOS("CRED").Total = (dCreditoCausados / 30.4166 * DiasIMssTotal)
                Else
                    pCONCEPTOS("CRED").Total = dCreditoCausados - pTRABAJADOR.CRED_anterior
                End If

                'Capturado
                If pCONCEPTOS("CRED").Capturado = True Then
                    ' A captured CRED overrides the computed credit before the net is taken, so
                    ' the capture flows into "51" or "51A".
                    If pCONCEPTOS("CRED").Cap1 <> 0 Then
                        pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                    ElseIf (pCONCEPTOS("CRED").Cap2 <> 0) Then
                        pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap2
                    ElseIf (pCONCEPTOS("CRED").Cap3 <> 0) Then
                        pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap3
                    End If
                End If

                ' A positive net goes to "51" with "51A" cleared. Zero or negative goes to "51A",
                ' kept negative, with "51" cleared, so exactly one of the two carries the result.
                dImpuestoNeto = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total
                If dImpuestoNeto > 0 Then
                    pCONCEPTOS("51").Total = dImpuestoNeto
                    pCONCEPTOS("51A").Total = 0
                Else
                    pCONCEPTOS("51").Total = 0
                    pCONCEPTOS("51A").Total = dImpuestoNeto
                End If

                'Capturado
                If pCONCEPTOS("51A").Capturado = True Then
                    ' Only "51A" is checked for a capture here, since a captured "51" was handled
                    ' before any calculation.
                    If pCONCEPTOS("51A").Cap1 <> 0 Then
                        pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
                    ElseIf (pCONCEPTOS("51A").Cap2 <> 0) Then
                        pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
                    ElseIf (pCONCEPTOS("51A").Cap3 <> 0) Then
                        pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
                    End If
                End If
            End If


        Catch ex As Exception
            ' Failures in the table lookups or collection access land here; totals already written
            ' stay as they are.
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Table-name variant: tax and credit come from CLS_IMPUESTOS helpers, using the table name
    ''' held on the period, with PGR1 taken as is, without scaling or accumulation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pSUELDO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dImpuesto As Double
        Dim dCredito As Double
        Dim dImpuestoNeto As Double
        Dim pPERIODO As CLS_PERIODO
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            pSUELDO = pCONCEPTOS("PGR1").Total
            dImpuesto = 0
            dCredito = 0
            ' A zero or negative PGR1 skips both helpers, so IMP1 and CRED are written as 0.
            If pSUELDO > 0 Then
                dImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, pSUELDO)
                dCredito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, pSUELDO)
            End If
            pCONCEPTOS("IMP1").Total = dImpuesto
            pCONCEPTOS("CRED").Total = dCredito
            dImpuestoNeto = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total
            ' A net of exactly zero writes neither "51" nor "51A", so both keep whatever totals
            ' they already had.
            If dImpuestoNeto > 0 Then
                pCONCEPTOS("51").Total = dImpuestoNeto
                pCONCEPTOS("51A").Total = 0
            ElseIf dImpuestoNeto < 0 Then
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = dImpuestoNeto
            End If
            'Capturado
            If pCONCEPTOS("51").Capturado = True Then
                ' A captured "51" clears "51A" first; if all three capture slots are zero, "51"
                ' keeps the computed value.
                pCONCEPTOS("51A").Total = 0
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf (pCONCEPTOS("51").Cap2 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf (pCONCEPTOS("51").Cap3 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
            End If
            ' The "51A" capture runs last and clears "51", so when both are captured "51A" wins
            ' and "51" ends at 0.
            If pCONCEPTOS("51A").Capturado = True Then
                pCONCEPTOS("51").Total = 0
                If pCONCEPTOS("51A").Cap1 <> 0 Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
                ElseIf (pCONCEPTOS("51A").Cap2 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
                ElseIf (pCONCEPTOS("51A").Cap3 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-to-date variant: mANUALES supplies the AcumuladoMensual values for the month so far,
    ''' and gPARAMS02.DiasProyecta is the month length the base is projected to. At month end the
    ''' whole month is priced and what was already withheld is subtracted. Before month end the base
    ''' is projected and the result is prorated to the days counted in this period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DiasPagoPenSub As Double
        Dim CreditoPorrcDias As Double
        Dim CreditoPorrcDiasCausados As Double
        Dim TotalDiasPagados As Double
        Dim LocalDiasTrabajados As Double

        Dim pSUELDO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dSueldoMinimo As Double
        Dim dSubsidio As Double
        Dim dSubsidioCausados As Double
        Dim dSueldoMinCausados As Double
        Dim dImpuesto As Double
        Dim oTabla As System.Data.DataTable
        Dim dCredito As Double
        Dim dCreditoCausados As Double
        Dim dImpuestoS As Double
        Dim dImpuestoCausados As Double
        Dim dImpuestoNeto As Double
        Dim dImpuestoNetoMensual As Double
        Dim dLimiteInferior As Double
        Dim dExcedentedeLimite As Double
        Dim dCuotaFija As Double
        Dim FILA As Object
        Dim oTablaS As CLS_TABLAS_IMPUESTOS
        Dim oTablaSUB As CLS_TABLAS_IMPUESTOS
        Dim oTablaCRED As CLS_TABLAS_IMPUESTOS
        Dim mCTE As Double
        Dim mLI As Double
        Dim mCF As Double
        Dim mEXD As Double
        Dim pPERIODO As CLS_PERIODO
        Dim DiasIMssTotal As Double
        Dim VacacionesAFavor As Double
        Dim SubsidioAcumulado As Double
        Dim CreditoAcumulado As Double
        Dim DiasSubsidioCausados As Double
        Dim DiasCreditoCausados As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pMANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            pMANUALES = mANUALES

            Dim diasPeriodo As Double = gPARAMS02.DiasProyecta
            ' Days in this period across five day concepts; the next line sums the same five from
            ' the month-to-date accumulations.
            Dim DiasAcumMesDVAC As Double = pCONCEPTOS("DVIG").Total + pCONCEPTOS("DPEND").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total + pCONCEPTOS("SEPD").Total
            Dim DiasDVACacumMensual As Double = pMANUALES("DVIG").AcumuladoMensual + pMANUALES("DPEND").AcumuladoMensual + pMANUALES("DVAC").AcumuladoMensual + pMANUALES("DIASC").AcumuladoMensual + pMANUALES("SEPD").AcumuladoMensual
            Dim DiasAcumDvac As Double = DiasAcumMesDVAC + DiasDVACacumMensual

            ' With no positive PGR1 the whole calculation is skipped, and IMP1, SUBS and CRED are
            ' zeroed.
            If pCONCEPTOS("PGR1").Total > 0 Then

                'SI ES PERIODO DE FIN DE MES ACUMULAMOS EL PGR1*
                If pPERIODO.IsMesFin = True Then
                    ' At month end the base is the month's actual PGR1 (accumulated plus current),
                    ' unscaled; it is 0 if this period has no counted days.
                    dSubsidio = IIf(DiasAcumMesDVAC > 0, pMANUALES("PGR1").AcumuladoMensual + pCONCEPTOS("PGR1").Total, 0)
                Else
                    ' IIf evaluates both branches, so the division runs even when DiasAcumMesDVAC
                    ' is 0. With Double a zero divisor yields Infinity or NaN instead of an error, and the 0
                    ' branch is the one returned. Outside month end the month-to-date pay is
                    ' scaled to diasPeriodo days, e.g. 4000 over 15 days scaled to 30 gives 8000.
                    dSubsidio = IIf(DiasAcumMesDVAC > 0, (pMANUALES("PGR1").AcumuladoMensual + pCONCEPTOS("PGR1").Total) / DiasAcumDvac * diasPeriodo, 0)
                End If

                'SI EXISTE CAPTURADO TOMA EL PRIORI
                If pCONCEPTOS("PGR1").Cap1 <> 0 Then : pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1 : dSubsidio = pCONCEPTOS("PGR1").Total
                ElseIf pCONCEPTOS("PGR1").Cap2 <> 0 Then : pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap2 : dSubsidio = pCONCEPTOS("PGR1").Total
                ElseIf pCONCEPTOS("PGR1").Cap3 <> 0 Then : pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap3 : dSubsidio = pCONCEPTOS("PGR1").Total
                End If

                ' A nonzero PGR1 capture slot replaces the base with the captured amount directly,
                ' unscaled, without consulting the Capturado flag.
                oTablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSubsidio)
                oTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSubsidio)
                oTablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSubsidio)

                dLimiteInferior = oTablaS.LimiteInferior
                dCuotaFija = oTablaS.CuotaFija
                mEXD = oTablaS.Excedente / 100
                ' Same bracket formula as the other variants, applied to the actual or projected
                ' monthly base.
                dImpuesto = (dSubsidio - dLimiteInferior) * mEXD + dCuotaFija

                'SI ES FIN DE MES SE RESTAN LOS DEMAS IMPS
                If pPERIODO.IsMesFin = True Then
                    ' Month end subtracts the IMP1 already accumulated this month, so this period
                    ' carries the remainder. Otherwise the monthly tax is prorated, e.g. 900 / 30
                    ' × 15 = 450 for 15 counted days.
                    dImpuesto = dImpuesto - pMANUALES("IMP1").AcumuladoMensual
                Else
                    'SE PROYECTAN LOS DIAS PENDIENTES DE PAGAR
                    dImpuesto = (dImpuesto / diasPeriodo * DiasAcumMesDVAC)
                End If

                ' IMP1 is written before the capture check, so a captured IMP1 overrides it. The
                ' credit below is still driven by the base, not by IMP1.
                pCONCEPTOS("IMP1").Total = dImpuesto

                'SI EXISTE CAPTURADO IMPUESTOS
                If pCONCEPTOS("IMP1").Capturado = True Then
                    If pCONCEPTOS("IMP1").Cap1 <> 0 Then
                        pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                    ElseIf pCONCEPTOS("IMP1").Cap2 <> 0 Then
                        pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap2
                    ElseIf pCONCEPTOS("IMP1").Cap3 <> 0 Then
                        pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap3
                    End If
                End If

                'SUBSIDIOS
                pCONCEPTOS("SUBS").Total = 0

                ' The credit uses the table 115 fixed amount, with the same month-end subtraction
                ' or day proration as IMP1.
                dCreditoCausados = oTablaCRED.CuotaFija
                If pPERIODO.IsMesFin = True Then
                    dCreditoCausados = dCreditoCausados - pMANUALES("CRED").AcumuladoMensual
                Else
                    dCreditoCausados = (dCreditoCausados / diasPeriodo * DiasAcumMesDVAC)
                End If
                pCONCEPTOS("CRED").Total = dCreditoCausados

                'SI EXISTE CAPTURADO CREDITOS
                If pCONCEPTOS("CRED").Cap1 <> 0 Then
                    ' Like the PGR1 capture here, the CRED capture is driven by any nonzero slot
                    ' rather than by the Capturado flag.
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                ElseIf pCONCEPTOS("CRED").Cap2 <> 0 Then
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap2
                ElseIf pCONCEPTOS("CRED").Cap3 <> 0 Then
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap3
                End If
            Else
                ' Zero PGR1 zeroes all three components, so the net below is 0.
                pCONCEPTOS("IMP1").Total = 0 : pCONCEPTOS("SUBS").Total = 0 : pCONCEPTOS("CRED").Total = 0
            End If

            'IMPUESTO NETO
            dImpuestoNeto = pCONCEPTOS("IMP1").Total - (pCONCEPTOS("SUBS").Total + pCONCEPTOS("CRED").Total)

            ' SUBS is 0 on both paths above, so the net is IMP1 − CRED. A net of exactly zero
            ' writes neither "51" nor "51A".
            If dImpuestoNeto > 0 Then
                pCONCEPTOS("51").Total = dImpuestoNeto : pCONCEPTOS("51A").Total = 0
            ElseIf dImpuestoNeto < 0 Then
                pCONCEPTOS("51").Total = 0 : pCONCEPTOS("51A").Total = dImpuestoNeto
            End If

            'SI ES FIN DE MES ACUMULAMOS LOS 51A
            If pPERIODO.IsMesFin = True And pCONCEPTOS("51A").Total < 0 Then
                ' At month end a negative "51A" is rescaled by the month's DVIG accumulation plus
                ' this period's days over diasPeriodo, e.g. −300 / 30 × (10 + 15) = −250.
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Total / diasPeriodo * (pMANUALES("DVIG").AcumuladoMensual + DiasAcumMesDVAC)
            End If

            'IMPUESTO NETO CAPTURADO
            If pCONCEPTOS("51").Capturado = True Then
                ' A captured "51" clears "51A" before its first nonzero slot is applied.
                pCONCEPTOS("51A").Total = 0
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf (pCONCEPTOS("51").Cap2 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf (pCONCEPTOS("51").Cap3 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
            End If

            'IMPUESTO FAVOR CAPTURADO CON VALOR ABSOLUTO
            If pCONCEPTOS("51A").Capturado = True Then
                ' The "51A" capture is applied last and clears "51", so it prevails when both are
                ' captured.
                pCONCEPTOS("51").Total = 0
                If pCONCEPTOS("51A").Cap1 <> 0 Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
                ElseIf (pCONCEPTOS("51A").Cap2 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
                ElseIf (pCONCEPTOS("51A").Cap3 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spread variant: the month's remaining tax is spread evenly over the periods left. The base
    ''' is the current PGR1 repeated for the remaining periods plus what has accumulated this month.
    ''' IMP1 and CRED are each the month's amount minus what was already charged, divided by the
    ''' periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim pSUELDO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dImpuesto As Double
        Dim dCredito As Double
        Dim dImpuestoNeto As Double
        Dim dLimiteInferior As Double
        Dim dCuotaFija As Double
        Dim oTablaS As CLS_TABLAS_IMPUESTOS
        Dim oTablaSUB As CLS_TABLAS_IMPUESTOS
        Dim oTablaCRED As CLS_TABLAS_IMPUESTOS
        Dim pPERIODO As CLS_PERIODO
        Dim DiasProyectados As Integer
        Dim MontoEXC As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pMANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            pMANUALES = mANUALES

            ' Counts the periods left including this one, e.g. SecuenciasMes 4 and SecuenciaActual
            ' 2 give 3. It is forced to at least 1, so the divisions below never hit zero.
            DiasProyectados = (pPERIODO.SecuenciasMes) - pPERIODO.SecuenciaActual + 1
            If DiasProyectados <= 0 Then
                DiasProyectados = 1
            End If
            'CAPTURADO DEL PGR1
            If pCONCEPTOS("PGR1").Capturado = True Then
                ' A captured PGR1 uses Cap1 only and stands as the whole monthly base, with no
                ' projection; a Cap1 of 0 overwrites the total with 0.
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                pSUELDO = pCONCEPTOS("PGR1").Total
            Else
                ' E.g. PGR1 2000 with 3 periods left and 2000 accumulated gives a projected base
                ' of 2000 × 3 + 2000 = 8000.
                pSUELDO = pCONCEPTOS("PGR1").Total * DiasProyectados + pMANUALES("PGR1").AcumuladoMensual
            End If
            'CALCULOS DE ISPT
            If pCONCEPTOS("PGR1").Total > 0 Then
                ' The gate above tests the PGR1 total after any capture, so a capture with Cap1 0
                ' lands in the zeroing branch.
                oTablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pSUELDO)
                oTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pSUELDO)
                oTablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pSUELDO)

                If pCONCEPTOS("IMP1").Capturado = True Then
                    ' A captured IMP1 also comes from Cap1 alone, and it is still divided by the
                    ' periods left further down.
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                Else
                    dLimiteInferior = oTablaS.LimiteInferior
                    dCuotaFija = oTablaS.CuotaFija
                    MontoEXC = oTablaS.Excedente / 100
                    dImpuesto = (pSUELDO - dLimiteInferior) * MontoEXC + dCuotaFija
                    ' Monthly tax minus the IMP1 already accumulated this month is what remains to
                    ' charge.
                    pCONCEPTOS("IMP1").Total = dImpuesto - pMANUALES("IMP1").AcumuladoMensual
                End If


                If pCONCEPTOS("CRED").Capturado = True Then
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                Else
                    dCuotaFija = oTablaCRED.CuotaFija
                    ' Remaining credit for the month is the table 115 fixed amount less the CRED
                    ' already given.
                    pCONCEPTOS("CRED").Total = (dCuotaFija - pMANUALES("CRED").AcumuladoMensual)
                End If
                ' Remaining amounts are split over the periods left, e.g. 900 − 300 = 600 with 3
                ' periods left gives 200 this period; captured values are divided too.
                pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Total / DiasProyectados
                pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Total / DiasProyectados
            Else
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("CRED").Total = 0
                ' SUBS is zeroed only on this path.
                pCONCEPTOS("SUBS").Total = 0
            End If
            'IMPUESTO NETO
            dImpuestoNeto = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total
            ' A net of exactly zero leaves both "51" and "51A" untouched.
            If dImpuestoNeto > 0 Then
                pCONCEPTOS("51").Total = dImpuestoNeto
                pCONCEPTOS("51A").Total = 0
            ElseIf dImpuestoNeto < 0 Then
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = dImpuestoNeto
            End If
            'IMPUESTO NETO CAPTURADO
            If pCONCEPTOS("51").Capturado = True Then
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf (pCONCEPTOS("51").Cap2 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf (pCONCEPTOS("51").Cap3 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
                ' "51A" is cleared after the "51" slots are applied. The "51A" block that follows
                ' clears "51", so it prevails if both are captured.
                pCONCEPTOS("51A").Total = 0
            End If
            'IMPUESTO FAVOR CAPTURADO CON VALOR ABSOLUTO
            If pCONCEPTOS("51A").Capturado = True Then
                If pCONCEPTOS("51A").Cap1 <> 0 Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
                ElseIf (pCONCEPTOS("51A").Cap2 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
                ElseIf (pCONCEPTOS("51A").Cap3 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
                End If
                pCONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Day-based projection variant: future pay is estimated from the daily wage. For the QUINCENAL
    ''' category, IMP1 and CRED are prorated to this period's days, or at month end set to the
    ''' month's remainder. Outside month end a net in favour is suppressed; at month end it is
    ''' rescaled to the days worked in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim pSUELDO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dImpuesto As Double
        Dim dCredito As Double
        Dim dImpuestoNeto As Double
        Dim dLimiteInferior As Double
        Dim dCuotaFija As Double
        Dim oTablaS As CLS_TABLAS_IMPUESTOS
        Dim oTablaSUB As CLS_TABLAS_IMPUESTOS
        Dim oTablaCRED As CLS_TABLAS_IMPUESTOS
        Dim pPERIODO As CLS_PERIODO

        Dim DiasProyectados As Double

        Dim MontoEXC As Double

        Dim DIASACUM51B As Double
        Dim DiasACUM51D As Double
        Dim DIASPROY51B As Integer

        Dim PGR1_ACUM_PROY As Double
        Dim SUELDODIARIO As Double
        Dim LocalDiasProyectados As Double
        Dim IMPUESTONETO As Double
        Dim DIASPROY51B_ACUMULADOS As Double
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pMANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DiasTotal As Integer
        Dim diasApagar As Integer

        Dim DIASCOTIZADOSMES As Double
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            pMANUALES = mANUALES

            ' Counts the periods left including this one, at least 1.
            DiasProyectados = (pPERIODO.SecuenciasMes) - pPERIODO.SecuenciaActual + 1
            If DiasProyectados <= 0 Then
                DiasProyectados = 1
            End If

            ' Days per period: 7 for "SEMANAL", 15 for every other category.
            diasApagar = IIf(pPERIODO.Categoria = "SEMANAL", 7, 15)

            ' Future days still to be paid after this period: zero at month end, otherwise the
            ' remaining periods' days less this period, e.g. 2 × 15 − 15 = 15.
            DiasACUM51D = IIf(pPERIODO.IsMesFin, 0, DiasProyectados * diasApagar) 'CALCULO CUANDO NO ES FIN DE MES

            'SI ES FINAL DEL SIGUIENTE MES RESTAMOS LOS DIAS PENDIENTES DE PAGAR
            If DiasACUM51D > 0 Then
                DiasACUM51D = DiasACUM51D - diasApagar
            End If

            ' Same day count without removing this period (30 in the example), used as the
            ' proration divisor. Outside month end it is at least 7, because the periods left are
            ' at least 1.
            DIASACUM51B = IIf(pPERIODO.IsMesFin, 0, DiasProyectados * diasApagar) 'CALCULO CUANDO NO ES FIN DE MES
            ' Full month length in days, e.g. 2 × 15 = 30, used at month end to rescale a negative
            ' "51A".
            DiasTotal = pPERIODO.SecuenciasMes * diasApagar  'CALCULO CUANDO SI ES FIN DE MES

            DIASCOTIZADOSMES = pCONCEPTOS("DNETO").Total
            ' Days worked so far this month including this period. The total is stored in an
            ' Integer, so a fractional day total is rounded.
            DIASPROY51B = DIASCOTIZADOSMES + pMANUALES("DNETO").AcumuladoMensual


            If pCONCEPTOS("PGR1").Capturado = True Then
                pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                ' A captured PGR1 is taken from Cap1 alone as the whole monthly base.
                PGR1_ACUM_PROY = pCONCEPTOS("PGR1").Total
            Else
                ' E.g. current PGR1 3000, nothing accumulated, and a daily wage of 200 over 15
                ' future days gives 3000 + 200 × 15 = 6000.
                PGR1_ACUM_PROY = pCONCEPTOS("PGR1").Total + pMANUALES("PGR1").AcumuladoMensual + (pTRABAJADOR.SueldoDiario * DiasACUM51D)
            End If

            'CALCULOS DE ISPT
            If pCONCEPTOS("PGR1").Total > 0 Then
                ' The calculation above is gated on the current period's PGR1; rows 113 and 115
                ' are picked by the projected base.
                oTablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_ACUM_PROY)
                oTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_ACUM_PROY)
                oTablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_ACUM_PROY)

                If pCONCEPTOS("IMP1").Capturado = True Then
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                Else
                    dLimiteInferior = oTablaS.LimiteInferior
                    dCuotaFija = oTablaS.CuotaFija
                    MontoEXC = oTablaS.Excedente / 100

                    dImpuesto = (PGR1_ACUM_PROY - dLimiteInferior) * MontoEXC + dCuotaFija
                    ' Only the QUINCENAL category writes IMP1 here; for other categories the IMP1
                    ' total already in the collection is kept.
                    If pPERIODO.Categoria = "QUINCENAL" Then
                        If pPERIODO.IsMesFin = True Then ' trabajadores quincenales que tienen fin de mes en 2 quicenas
                            ' With no days worked this month the tax is 0. Otherwise, at month
                            ' end, the IMP1 accumulated this month is subtracted.
                            If DIASPROY51B + DIASCOTIZADOSMES = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                pCONCEPTOS("IMP1").Total = (dImpuesto - pMANUALES("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If DIASPROY51B + DIASCOTIZADOSMES = 0 Then
                                pCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Projected monthly tax is prorated to this period's days, e.g.
                                ' 1200 / 30 × 15 = 600.
                                pCONCEPTOS("IMP1").Total = (dImpuesto / DIASACUM51B) * DIASCOTIZADOSMES        'SE PROYECTAN LOS DIAS PENDIENTES DE PAGAR
                            End If
                        End If
                    End If
                End If

                If pCONCEPTOS("CRED").Capturado = True Then
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                Else
                    dCuotaFija = oTablaCRED.CuotaFija
                    ' A positive fixed credit follows the same QUINCENAL-only logic as IMP1.
                    If dCuotaFija > 0 Then
                        If pPERIODO.Categoria = "QUINCENAL" Then
                            If pPERIODO.IsMesFin = True Then
                                If DIASPROY51B + DIASCOTIZADOSMES = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    pCONCEPTOS("CRED").Total = (dCuotaFija - pMANUALES("CRED").AcumuladoMensual)
                                End If
                            Else
                                If DIASPROY51B + DIASCOTIZADOSMES = 0 Then
                                    pCONCEPTOS("CRED").Total = 0
                                Else
                                    ' E.g. a credit of 450 gives 450 / 30 × 15 = 225 for a 15-day
                                    ' period.
                                    pCONCEPTOS("CRED").Total = ((dCuotaFija / DIASACUM51B) * DIASCOTIZADOSMES)
                                End If
                            End If
                        End If
                    Else
                        ' When the bracket gives no credit, any credit already given this month is
                        ' reversed, e.g. an accumulated 150 becomes −150, which raises the net.
                        pCONCEPTOS("CRED").Total = 0
                        If pMANUALES("CRED").AcumuladoMensual > 0 Then
                            pCONCEPTOS("CRED").Total = pMANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                ' Zero or negative PGR1 zeroes IMP1 and CRED; the resulting zero net then leaves
                ' "51" and "51A" as they were.
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("CRED").Total = 0
            End If

            'IMPUESTO NETO
            IMPUESTONETO = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total
            ' A positive net goes to "51" and a negative one to "51A"; exactly zero writes
            ' neither.
            If IMPUESTONETO > 0 Then
                pCONCEPTOS("51").Total = IMPUESTONETO
                pCONCEPTOS("51A").Total = 0
            ElseIf IMPUESTONETO < 0 Then
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = IMPUESTONETO
            End If

            'AQUI HACEMOS 0 LOS QUE NO SON FINALES DE MES
            If pPERIODO.IsMesFin = False And pCONCEPTOS("51A").Total <> 0 Then
                ' Outside month end a nonzero "51A" is dropped: both results are cleared and CRED
                ' is set equal to IMP1, so the period nets to zero, e.g. IMP1 300 and CRED 450
                ' become 300 and 300.
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = 0
                pCONCEPTOS("CRED").Total = pCONCEPTOS("IMP1").Total
            End If

            If pPERIODO.IsMesFin = True And pCONCEPTOS("51A").Total < 0 Then
                ' At month end a negative "51A" is rescaled to days worked, e.g. −300 / 30 × (15 +
                ' 0 + 15) = −300.
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Total / DiasTotal * (pMANUALES("DVIG").AcumuladoMensual + pMANUALES("SEPD").AcumuladoMensual + DIASCOTIZADOSMES)
            End If

            'IMPUESTO NETO CAPTURADO
            If pCONCEPTOS("51").Capturado = True Then
                If pCONCEPTOS("51").Cap1 <> 0 Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                ElseIf (pCONCEPTOS("51").Cap2 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap2
                ElseIf (pCONCEPTOS("51").Cap3 <> 0) Then
                    pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap3
                End If
                ' "51A" is cleared after the "51" capture is applied; a "51A" capture below clears
                ' "51" and prevails if both are set.
                pCONCEPTOS("51A").Total = 0
            End If

            If pCONCEPTOS("51A").Capturado = True Then  'IMPUESTO FAVOR CAPTURADOS
                If pCONCEPTOS("51A").Cap1 <> 0 Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
                ElseIf (pCONCEPTOS("51A").Cap2 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap2
                ElseIf (pCONCEPTOS("51A").Cap3 <> 0) Then
                    pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap3
                End If
                pCONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes the amounts in concepts "31", "30", "31A" and "21" flagged with Reglamento 86 by a
    ''' marginal-rate method. Each amount's monthly share (amount / 365 × 30) is added to the
    ''' monthly wage, and the tax on that sum is compared with the tax on the wage alone. The
    ''' difference divided by the share gives a rate, which is applied to the whole amount. The
    ''' results are summed into "51B" unless "51B" is captured.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SalarioDiarioIntegrado As Double

        Dim MontoDePTU31 As Double
        Dim MontoDePTU30 As Double
        Dim MontoDePTU21 As Double

        Dim TASAISPT31 As Double
        Dim TASAISPT30 As Double
        Dim TASAISPT21 As Double

        Dim ISPT_INTEGRADO As Double
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasmes As Integer

        Dim AUXDIAS As Double
        Dim AUXDIAS30 As Double
        Dim AUXDIAS21 As Double

        Dim SDIINT31 As Double
        Dim SDIINT30 As Double
        Dim SDIINT21 As Double

        Dim ISPTINT31 As Double
        Dim ISPTINT30 As Double
        Dim ISPTINT21 As Double

        Dim AUXTASA31 As Double
        Dim AUXTASA30 As Double
        Dim AUXTASA21 As Double
        Dim oISR As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim oISR31 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim oISR21 As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim HOMOLOGACAO31 As Double
        Dim HOMOLOGACAO30 As Double
        Dim HOMOLOGACAO21 As Double

        Dim MontoEXC31 As Double
        Dim MontoEXC30 As Double
        Dim MontoEXC21 As Double
        Dim dResult As Double
        Try
            pCONCEPTOS = mCONCEPTOS
            diasmes = System.DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))
            diasmes = 30
            ' diasmes is 30 at this point, so the baseline is the daily wage × 30.
            SalarioDiarioIntegrado = mTRABAJADOR.SueldoDiario * diasmes
            ' oISR keeps the baseline tax in ISPT, and each comparison below subtracts it.
            oISR.CalculoReglamento113_(SalarioDiarioIntegrado)

            ISPT_INTEGRADO = 0
            ISPTINT30 = 0
            ISPTINT21 = 0
            ISPTINT31 = 0

            If pCONCEPTOS("31").Reglamento = 86 And pCONCEPTOS("31").Total <> 0 Then
                ' The taxed part is the total less its exempt concept "EX31".
                MontoDePTU31 = pCONCEPTOS("31").Total - pCONCEPTOS("EX31").Total
                SDIINT31 = MontoDePTU31 / 365 * diasmes
                oISR31.CalculoReglamento113_(SalarioDiarioIntegrado + SDIINT31)
                ' E.g. an amount of 3650 gives a share of 300; if the tax on 9000 is 800 and on
                ' 9300 is 860, the rate is 60 / 300 = 0.2 and the tax is 3650 × 0.2 = 730.
                HOMOLOGACAO31 = oISR31.ISPT - oISR.ISPT
                ' A zero share would divide by zero, so that case adds nothing.
                If SDIINT31 <> 0 Then
                    AUXTASA31 = HOMOLOGACAO31 / SDIINT31
                    ISPT_INTEGRADO = ISPT_INTEGRADO + (MontoDePTU31 * AUXTASA31)
                Else
                    ISPT_INTEGRADO += 0
                End If
            Else
                ISPT_INTEGRADO += 0
            End If

            If pCONCEPTOS("30").Reglamento = 86 And pCONCEPTOS("30").Total <> 0 Then
                ' For "30", a captured "51B" or, failing that, a captured "51D" supplies its Cap1
                ' directly instead of the marginal calculation.
                If pCONCEPTOS("51B").Capturado = True Then
                    ISPTINT30 = pCONCEPTOS("51B").Cap1
                ElseIf pCONCEPTOS("51D").Capturado = True Then
                    ISPTINT30 = pCONCEPTOS("51D").Cap1
                Else
                    MontoDePTU30 = pCONCEPTOS("30").Total - pCONCEPTOS("EX30").Total
                    SDIINT30 = MontoDePTU30 / 365 * diasmes
                    ' oISR31 is reused for "30" and "31A", so its ISPT is read right after each
                    ' call.
                    oISR31.CalculoReglamento113_(SalarioDiarioIntegrado + SDIINT30)
                    HOMOLOGACAO30 = oISR31.ISPT - oISR.ISPT
                    If SDIINT30 <> 0 Then
                        AUXTASA30 = HOMOLOGACAO30 / SDIINT30
                        ISPTINT30 = MontoDePTU30 * AUXTASA30
                    Else
                        ISPTINT30 = 0
                    End If
                End If
            Else
                ISPTINT30 = 0
            End If

            If pCONCEPTOS("31A").Reglamento = 86 And pCONCEPTOS("31A").Total <> 0 Then
                If pCONCEPTOS("51B").Capturado = True Then
                    ISPTINT31 = pCONCEPTOS("51B").Cap1
                ElseIf pCONCEPTOS("51D").Capturado = True Then
                    ISPTINT31 = pCONCEPTOS("51D").Cap1
                Else
                    ' For "31A" the whole total is taxed; no exempt concept is subtracted.
                    MontoDePTU30 = pCONCEPTOS("31A").Total
                    SDIINT30 = MontoDePTU30 / 365 * diasmes
                    oISR31.CalculoReglamento113_(SalarioDiarioIntegrado + SDIINT30)
                    HOMOLOGACAO30 = oISR31.ISPT - oISR.ISPT
                    If SDIINT30 <> 0 Then
                        AUXTASA30 = HOMOLOGACAO30 / SDIINT30
                        ISPTINT31 = MontoDePTU30 * AUXTASA30
                    Else
                        ISPTINT31 = 0
                    End If
                End If
            Else
                ISPTINT31 = 0
            End If

            ' There is no else branch, so ISPTINT21 keeps its initial 0 when "21" does not
            ' qualify.
            If pCONCEPTOS("21").Reglamento = 86 And pCONCEPTOS("21").Total <> 0 Then
                MontoDePTU21 = pCONCEPTOS("21").Total - pCONCEPTOS("EX21").Total
                SDIINT21 = MontoDePTU21 / 365 * diasmes
                oISR21.CalculoReglamento113_(SalarioDiarioIntegrado + SDIINT21)
                HOMOLOGACAO21 = oISR21.ISPT - oISR.ISPT
                If SDIINT21 <> 0 Then
                    AUXTASA21 = HOMOLOGACAO21 / SDIINT21
                    ISPTINT21 = MontoDePTU21 * AUXTASA21
                Else
                    ISPTINT21 = 0
                End If
            End If

            ' A captured "51B" replaces the summed result with its first nonzero slot; if all
            ' slots are zero, the total already held is kept.
            If pCONCEPTOS("51B").Capturado = True Then
                If pCONCEPTOS("51B").Cap1 <> 0 Then
                    pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap1
                ElseIf (pCONCEPTOS("51B").Cap2 <> 0) Then
                    pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap2
                ElseIf (pCONCEPTOS("51B").Cap3 <> 0) Then
                    pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap3
                End If
            Else
                pCONCEPTOS("51B").Total = ISPTINT30 + ISPTINT21 + ISPT_INTEGRADO + ISPTINT31
            End If

            ' When IsEspecial is set and IsEspecial2 is clear, the regular results are zeroed so
            ' only "51B" carries tax; this holds only if the "51" methods ran before this one.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                pCONCEPTOS("51A").Total = 0
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes PGR3 at the average rate of the monthly wage. The tax on SueldoDiario × days in the
    ''' month is divided by that base, and the rate is applied to PGR3, e.g. a tax of 930 on 9300
    ''' gives 0.1, so 500 of PGR3 yields 50. The result overwrites "51C" with no capture check.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTasa As Double = 0
        Dim poISR As New CLS_IMPUESTOS
        Try
            Dim pTRABAJADOR As CLS_TRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            pCONCEPTOS = mCONCEPTOS
            Dim mSDI As Double
            Dim mPGR3 As Double
            Dim mISR As Double
            Dim mISR51C As Double
            Dim diasMes As Integer

            ' Unlike the "51B" method, this uses the real length of the month of FechaInicial,
            ' e.g. 31 for a period starting in a 31-day month.
            diasMes = System.DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))
            mSDI = mTRABAJADOR.SueldoDiario * diasMes

            'SE OBTIENE TASA CONFORME AL INGRESO TOTAL GRAVADO
            poISR.CalculoReglamento113_(mSDI)
            ' A zero daily wage makes this a Double division by zero, which gives NaN or Infinity
            ' rather than an exception.
            mTasa = poISR.ISPT / mSDI
            'CALCULO DE INGRESOS FONACOT
            mPGR3 = pCONCEPTOS("PGR3").Total

            mISR51C = mPGR3 * mTasa
            pCONCEPTOS("51C").Total = mISR51C
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Only reflects a capture. If "51D" is captured, Cap1 becomes the total when Cap3 is zero, and
    ''' any nonzero Cap3 sets it to 0.01; without a capture the total is left untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado = True Then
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

End Class
