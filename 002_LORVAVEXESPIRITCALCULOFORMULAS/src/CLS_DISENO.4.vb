Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO


    'ISPT relativo a salarios______________________________________________________________________________
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS, dSALDOS As Double
        Dim dCREDITO As Double, dPAGAR As Double
        Dim Tabla_Isr As CLS_TABLAS_IMPUESTOS, dCuotaFija As Double, dExcedente As Double
        Dim dLiInferior As Double
        Dim Tabla_Credito As CLS_TABLAS_IMPUESTOS
        Dim Tabla_Subsidio As CLS_TABLAS_IMPUESTOS
        Dim mPeriodos As Integer, mPer As CLS_PERIODO
        Dim dSub As Double, DiasLV As Double, DiasInc As Double
        Dim DiasIncExc As Double, dDsubs1 As Double
        Dim mANUALCLTE As CLS_COLLECTION_CONCEPTOS
        Dim dISPT As Double, dCredito_Subsidio As Double, dISRAPAGAR As Double
        Dim DiasLV_ANL As Double, DiasInc_ANL As Double, DiasIncExc_ANL As Double
        Dim dDSubs1_ANL As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim dSub_Anual As Double, ISPT_ANUAL As Double, dCredito_Subsidio_Anual As Double

        Try
            mTrab = mTRABAJADOR
            mCOLLECTION = mCONCEPTOS
            mPer = mPERIODO
            'Proyección de Días al Año, convierte las cantidades mensuales
            mANUALCLTE = mANUALES
            ' Days per month from the global parameters, used to scale daily averages up to a
            ' monthly amount and monthly tax back down to days.
            Dim cDiasProyecta As Double = gPARAMS02.DiasProyecta

            'Acumulado _________________________________________________
            DiasLV = mCOLLECTION("DVIG").Total + mCOLLECTION("SEPD").Total + _
            mCOLLECTION("DPEND").Total + _
            mCOLLECTION("DVAC").Total() + mCOLLECTION("DIASC").Total

            ' Days in this period are DVIG, SEPD, DPEND, DVAC and DIASC less DAUS absences; the
            ' month-to-date count below uses the same codes from the accumulated collection.
            DiasLV = DiasLV - mCOLLECTION("DAUS").Total

            DiasInc = mANUALCLTE("DVIG").AcumuladoMensual + mANUALCLTE("SEPD").AcumuladoMensual + _
            mANUALCLTE("DPEND").AcumuladoMensual + _
            mANUALCLTE("DVAC").AcumuladoMensual + _
            mANUALCLTE("DIASC").AcumuladoMensual

            DiasInc = DiasInc - mANUALCLTE("DAUS").AcumuladoMensual

            ' Days reached so far this month. Example: 15 accumulated plus 15 now gives 30.
            DiasIncExc = DiasInc + DiasLV
            ' The test reads the stored PGR1 Total, before any captured value replaces it. With no
            ' positive taxable income, tax, subsidy and credit are all zeroed.
            If mCOLLECTION("PGR1").Total > 0 Then
                'Ingresos gravables del acumulado del año
                dSALDOS = mANUALCLTE("PGR1").AcumuladoMensual + mCOLLECTION("PGR1").Total

                ' Turns month-to-date taxable income into a monthly amount through its daily
                ' average. Example: 6000 accumulated plus 6000 now, over 30 days, with
                ' cDiasProyecta 30.4, gives 12160. It is skipped when DiasIncExc is zero, because
                ' dividing Doubles by zero yields a non-finite value rather than an exception.
                If DiasIncExc <> 0 Then dSALDOS = (dSALDOS / DiasIncExc) * cDiasProyecta 'Conversión mensual

                ' A captured PGR1 replaces the whole base, including the accumulation and the
                ' monthly conversion above. PSGR is still added afterwards.
                If mCOLLECTION("PGR1").Capturado Then
                    mCOLLECTION("PGR1").Total = mCOLLECTION("PGR1").Cap1
                    dSALDOS = mCOLLECTION("PGR1").Total
                End If


                ' PSGR is added after the conversion, so it enters the base at face value and is
                ' not projected by days.
                dSALDOS = dSALDOS + mCOLLECTION("PSGR").Total

                'la Imputacion o prestacion distinta a la gratificacion gravable ya esta dentro de saldo
                'Obtiene tabla de IMpuesto de acuerdo al monto.
                Tabla_Isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSALDOS)
                'Obtiene tabla de Credito al salario de acuerdo al monto
                Tabla_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSALDOS)
                'Obtiene tabla de Subsidio para el empleo de acuerdo al monto
                Tabla_Subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSALDOS)

                'ISR al cual se le restara el ISR de periodos anteriores(Acumulado)
                dLiInferior = Tabla_Isr.LimiteInferior
                dCuotaFija = Tabla_Isr.CuotaFija
                dExcedente = Tabla_Isr.Excedente / 100
                ' Tariff formula: the excess over the row's lower limit times its percentage, plus
                ' the fixed fee. Example: a base of 12160 on a row with lower limit 10000, 21.36
                ' percent and fee 1000 gives 2160 × 0.2136 + 1000 = 1461.38.
                dISPT = ((dSALDOS - dLiInferior) * dExcedente) + dCuotaFija
                ' Prorates the monthly tax to the days accrued this month, then leaves only the
                ' part not yet withheld this month.
                dISPT = (dISPT / cDiasProyecta) * DiasIncExc
                'Caso especial cuando se proyectan mas días que los laborados o mayores incidencias
                dISRAPAGAR = dISPT - mANUALCLTE("IMP1").AcumuladoMensual
                ' The result can be negative when more tax was withheld earlier in the month than
                ' the prorated amount now due.
                mCOLLECTION("IMP1").Total = dISRAPAGAR
                If mCOLLECTION("IMP1").Capturado Then
                    mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Cap1
                End If

                'No existe la tabla de subsicio al empleo se deja el constructor

                mCOLLECTION("SUBS").Total = 0

                ' The subsidy is the fixed fee of the row that table 115 returns for the same
                ' base. Example: 400 over 30.4 days times 30 days gives 394.74, before what was
                ' already granted is subtracted.
                dCREDITO = Tabla_Subsidio.CuotaFija
                dCREDITO = (dCREDITO / cDiasProyecta) * DiasIncExc

                ' The monthly subsidy is prorated the same way as the tax, net of what was
                ' already granted.
                dCREDITO = dCREDITO - mANUALCLTE("CRED").AcumuladoMensual


                mCOLLECTION("CRED").Total = dCREDITO
                If mCOLLECTION("CRED").Capturado Then
                    mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Cap1
                End If

            Else
                mCOLLECTION("IMP1").Total = 0
                mCOLLECTION("SUBS").Total = 0
                mCOLLECTION("CRED").Total = 0
            End If

            ' The net is split by sign. 51 holds a positive balance, and 51A holds a negative one
            ' as a negative number. When the net is exactly zero, neither concept is written and
            ' both keep their earlier Totals.
            dPAGAR = mCOLLECTION("IMP1").Total - mCOLLECTION("CRED").Total
            If dPAGAR > 0 Then
                mCOLLECTION("51").Total = dPAGAR
                mCOLLECTION("51A").Total = 0
            ElseIf dPAGAR < 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = dPAGAR
            End If
            ' The captured 51A check comes after this one, so if both are captured, 51A wins and
            ' 51 ends at zero.
            If mCOLLECTION("51").Capturado() Then
                mCOLLECTION("51").Total = mCOLLECTION("51").Cap1
                mCOLLECTION("51A").Total = 0
            End If
            If mCOLLECTION("51A").Capturado() Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = mCOLLECTION("51A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '   ISPT POR PROYECCION
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS, dSALDOS As Double
        Dim dCREDITO As Double, dPAGAR As Double
        Dim Tabla_Isr As CLS_TABLAS_IMPUESTOS, dCuotaFija As Double, dExcedente As Double
        Dim dLiInferior As Double
        Dim Tabla_Credito As CLS_TABLAS_IMPUESTOS
        Dim Tabla_Subsidio As CLS_TABLAS_IMPUESTOS
        Dim mPer As CLS_PERIODO
        Dim mANUALCLTE As CLS_COLLECTION_CONCEPTOS
        Dim dISPT As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim iMesesPeriodo As Integer
        Dim dExced As Double

        Try
            mTrab = mTRABAJADOR
            mCOLLECTION = mCONCEPTOS
            mPer = mPERIODO
            mANUALCLTE = mANUALES
            ' Counts the periods left in the month, the current one included. Example: 4 weekly
            ' periods with period 2 current gives 3.
            iMesesPeriodo = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
            ' Keeps the count at least 1, so the divisions further down never divide by zero when
            ' the current sequence is past the month's count.
            If iMesesPeriodo <= 0 Then iMesesPeriodo = 1

            If mCOLLECTION("PGR1").Capturado Then
                mCOLLECTION("PGR1").Total = mCOLLECTION("PGR1").Cap1
                dSALDOS = mCOLLECTION("PGR1").Total
            Else
                ' Projects the month: the current income times the remaining periods, plus what
                ' has accrued. Example: 3000 × 3 + 3000 accrued gives 12000. A captured PGR1 is
                ' used alone, without accumulation.
                dSALDOS = (mCOLLECTION("PGR1").Total * iMesesPeriodo) + mANUALCLTE("PGR1").AcumuladoMensual
            End If
            dSALDOS = dSALDOS + mCOLLECTION("PSGR").Total
            ' The test runs after a captured PGR1 has been copied into Total, so a captured zero
            ' also skips the calculation.
            If mCOLLECTION("PGR1").Total > 0 Then
                Tabla_Isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSALDOS)
                Tabla_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSALDOS)
                Tabla_Subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSALDOS)
                '                 Isr
                If mCOLLECTION("IMP1").Capturado Then
                    mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Cap1
                Else
                    dLiInferior = Tabla_Isr.LimiteInferior
                    dCuotaFija = Tabla_Isr.CuotaFija
                    dExcedente = Tabla_Isr.Excedente / 100
                    dISPT = ((dSALDOS - dLiInferior) * dExcedente) + dCuotaFija
                    ' Monthly tax on the projected base, less the tax already withheld this month,
                    ' leaves the amount still owed for the rest of the month.
                    mCOLLECTION("IMP1").Total = dISPT - mANUALCLTE("IMP1").AcumuladoMensual
                End If

                '                   Credito
                If mCOLLECTION("CRED").Capturado Then
                    mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Cap1
                Else
                    dCREDITO = Tabla_Subsidio.CuotaFija
                    ' The subsidy follows the same pattern: the table 115 fixed fee for the
                    ' projected base, less the credit already granted.
                    mCOLLECTION("CRED").Total = dCREDITO - mANUALCLTE("CRED").AcumuladoMensual
                End If

                ' The remaining tax and credit are spread evenly over the remaining periods,
                ' captured values included. Example: 900 owed with 3 periods left gives 300 now.
                mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Total / iMesesPeriodo

                mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Total / iMesesPeriodo
            Else
                mCOLLECTION("IMP1").Total = 0
                mCOLLECTION("CRED").Total = 0
                mCOLLECTION("SUBS").Total = 0
            End If

            dPAGAR = mCOLLECTION("IMP1").Total - mCOLLECTION("CRED").Total
            If dPAGAR > 0 Then
                mCOLLECTION("51").Total = dPAGAR
                mCOLLECTION("51A").Total = 0
            ElseIf dPAGAR < 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = dPAGAR
            End If
            If mCOLLECTION("51").Capturado Then
                mCOLLECTION("51").Total = mCOLLECTION("51").Cap1
                mCOLLECTION("51A").Total = 0
            End If
            If mCOLLECTION("51A").Capturado Then
                mCOLLECTION("51A").Total = mCOLLECTION("51A").Cap1
                mCOLLECTION("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '  ISPT POR PROYECCION, SUBSIDIO MENSUAL
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS, dSALDOS As Double
        Dim dCREDITO As Double, dPAGAR As Double
        Dim Tabla_Isr As CLS_TABLAS_IMPUESTOS, dCuotaFija As Double, dExcedente As Double
        Dim dLiInferior As Double
        Dim Tabla_Credito As CLS_TABLAS_IMPUESTOS
        Dim Tabla_Subsidio As CLS_TABLAS_IMPUESTOS
        Dim mPer As CLS_PERIODO
        Dim mANUALCLTE As CLS_COLLECTION_CONCEPTOS
        Dim dISPT As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim iMesesPeriodo As Double
        Dim dExced As Double
        Dim iDiasPago As Integer, dDiasAcum As Double
        Dim dDiasPago As Integer, dDiasProy As Double
        Dim iDiasInc As Integer, dProy22 As Double
        Dim iDiasAcum As Integer


        Try
            mTrab = mTRABAJADOR
            mCOLLECTION = mCONCEPTOS
            mPer = mPERIODO
            mANUALCLTE = mANUALES
            iMesesPeriodo = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
            If iMesesPeriodo <= 0 Then iMesesPeriodo = 1
            ' Any category other than SEMANAL is treated as 15 days per period.
            iDiasPago = IIf(mPer.Categoria = "SEMANAL", 7, 15)
            ' Days still to come after this period. They are zero at month end; otherwise they are
            ' the remaining periods times the period days, minus the current period. Example:
            ' quincenal, 2 periods, first current gives 30 − 15 = 15.
            If mPer.IsMesFin Then dDiasAcum = 0 Else dDiasAcum = iMesesPeriodo * iDiasPago
            If dDiasAcum > 0 Then dDiasAcum = dDiasAcum - iDiasPago

            ' Days covered by the projection, the current period included. They are zero at month
            ' end, where the formulas that divide by them are not used.
            If mPer.IsMesFin Then dDiasProy = 0 Else dDiasProy = iMesesPeriodo * iDiasPago

            ' The month's full day count by sequence. Example: 2 quincenas give 30.
            iDiasInc = mPer.SecuenciasMes * iDiasPago

            ' This period's paid days: DVIG, SEPD and DVAC only, with no DPEND, DIASC or DAUS.
            dProy22 = mCOLLECTION("DVIG").Total + mCOLLECTION("SEPD").Total + mCOLLECTION("DVAC").Total
            ' Month-to-date days including this period. Assigning to an Integer rounds the Double
            ' sum.
            iDiasAcum = dProy22 + mANUALCLTE("DVIG").AcumuladoMensual + mANUALCLTE("SEPD").AcumuladoMensual + mANUALCLTE("DVAC").AcumuladoMensual


            If mCOLLECTION("PGR1").Capturado Then
                mCOLLECTION("PGR1").Total = mCOLLECTION("PGR1").Cap1
                dSALDOS = mCOLLECTION("PGR1").Total
            Else
                ' Projects the monthly base as this period's income, plus the accumulated income,
                ' plus the daily salary for the days still to come. Example: 4500 + 0 + 300 × 15
                ' gives 9000.
                dSALDOS = mCOLLECTION("PGR1").Total + mANUALCLTE("PGR1").AcumuladoMensual + (mTrab.SueldoDiario * dDiasAcum)
            End If
            dSALDOS = dSALDOS + mCOLLECTION("PSGR").Total
            If mCOLLECTION("PGR1").Total > 0 Then
                Tabla_Isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSALDOS)
                Tabla_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSALDOS)
                Tabla_Subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSALDOS)
                '                 Isr
                If mCOLLECTION("IMP1").Capturado Then
                    mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Cap1
                Else
                    dLiInferior = Tabla_Isr.LimiteInferior
                    dCuotaFija = Tabla_Isr.CuotaFija
                    dExcedente = Tabla_Isr.Excedente / 100
                    dISPT = ((dSALDOS - dLiInferior) * dExcedente) + dCuotaFija
                    ' Only SEMANAL and QUINCENAL periods assign IMP1 here. For other categories,
                    ' IMP1 keeps whatever Total it already had.
                    If mPer.Categoria = "SEMANAL" OrElse mPer.Categoria = "QUINCENAL" Then
                        If mPer.IsMesFin Then
                            ' With no days at all, month-to-date plus current, no tax is charged.
                            If (iDiasAcum + dProy22 = 0) Then
                                mCOLLECTION("IMP1").Total = 0
                            Else
                                mCOLLECTION("IMP1").Total = dISPT - mANUALCLTE("IMP1").AcumuladoMensual
                            End If

                        Else
                            If (iDiasAcum + dProy22 = 0) Then
                                mCOLLECTION("IMP1").Total = 0
                            Else
                                ' Before month end, the monthly tax still owed is prorated to this
                                ' period's days. Example: 600 owed over 30 projected days with 15
                                ' days now gives 300.
                                mCOLLECTION("IMP1").Total = ((dISPT) - mANUALCLTE("IMP1").AcumuladoMensual) / dDiasProy * dProy22
                            End If
                        End If
                    End If

                End If

                '                   Credito
                If mCOLLECTION("CRED").Capturado() Then
                    mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Cap1
                Else
                    dCREDITO = Tabla_Subsidio.CuotaFija
                    ' The credit is prorated the same way as the tax. At month end it is the full
                    ' monthly subsidy less the credit already granted.
                    If dCREDITO > 0 Then
                        If mPer.Categoria = "SEMANAL" OrElse mPer.Categoria = "QUINCENAL" Then

                            If mPer.IsMesFin Then
                                If (iDiasAcum + dProy22 = 0) Then
                                    mCOLLECTION("CRED").Total = 0
                                Else
                                    mCOLLECTION("CRED").Total = dCREDITO - mANUALCLTE("CRED").AcumuladoMensual
                                End If
                            Else
                                If (iDiasAcum + dProy22 = 0) Then
                                    mCOLLECTION("CRED").Total = 0
                                Else
                                    mCOLLECTION("CRED").Total = ((dCREDITO) - mANUALCLTE("CRED").AcumuladoMensual) / dDiasProy * dProy22
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no subsidy for this base, CRED is set to minus the
                        ' credit already granted this month. Example: 150 granted gives −150,
                        ' which raises the net by 150.
                        mCOLLECTION("CRED").Total = 0
                        If mANUALCLTE("CRED").AcumuladoMensual > 0 Then
                            mCOLLECTION("CRED").Total = mANUALCLTE("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                mCOLLECTION("IMP1").Total = 0
                mCOLLECTION("CRED").Total = 0
            End If

            dPAGAR = mCOLLECTION("IMP1").Total - mCOLLECTION("CRED").Total
            If dPAGAR > 0 Then
                mCOLLECTION("51").Total = dPAGAR
                mCOLLECTION("51A").Total = 0
            ElseIf dPAGAR < 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = dPAGAR
            End If
            ' Before month end, a nonzero 51A clears both net concepts and lowers CRED to equal
            ' IMP1, so the period nets to zero.
            If Not mPer.IsMesFin And mCOLLECTION("51A").Total <> 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = 0
                mCOLLECTION("CRED").Total = mCOLLECTION("IMP1").Total
            End If
            If mPer.IsMesFin And mCOLLECTION("51A").Total < 0 Then
                ' At month end, a negative 51A is scaled by the month-to-date DVIG and SEPD days
                ' plus this period's days, over the month's full days. Example: −200 × 20 / 30
                ' gives −133.33.
                mCOLLECTION("51A").Total = (mCOLLECTION("51A").Total / iDiasInc) * (mANUALCLTE("DVIG").AcumuladoMensual + mANUALCLTE("SEPD").AcumuladoMensual + dProy22)
            End If
            If mCOLLECTION("51").Capturado Then
                mCOLLECTION("51").Total = mCOLLECTION("51").Cap1
                mCOLLECTION("51A").Total = 0
            End If
            If mCOLLECTION("51A").Capturado Then
                mCOLLECTION("51A").Total = mCOLLECTION("51A").Cap1
                mCOLLECTION("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '     ISPT  PARA CALCULO SEGÚN TABLAS___________________________________________________________________________________
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS, dSALDOS As Double
        Dim dCREDITO As Double, dPAGAR As Double, dISPT As Double
        Dim mPer As CLS_PERIODO
        Dim dSubsidio As Double
        Dim mTrab As CLS_TRABAJADORc
        Try
            '           Segun Tablas
            mTrab = mTRABAJADOR
            mCOLLECTION = mCONCEPTOS
            mPer = mPERIODO
            ' Uses only this period's PGR1, with no annual or monthly accumulation.
            dSALDOS = mCOLLECTION("PGR1").Total
            dISPT = 0
            dSubsidio = 0
            If dSALDOS > 0 Then
                ' The tax and subsidy come from the table named by the period's Tabla_Ispt,
                ' trimmed. A zero or negative base leaves both at zero.
                dISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPeriodo.Tabla_Ispt.Trim, dSALDOS)
                dSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPeriodo.Tabla_Ispt.Trim, dSALDOS)
            End If
            mCOLLECTION("IMP1").Total = dISPT
            mCOLLECTION("CRED").Total = dSubsidio
            ' Captured IMP1 and CRED replace the table results before the net is split.
            If mCOLLECTION("IMP1").Capturado() Then
                mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Cap1
            End If
            If mCOLLECTION("CRED").Capturado Then
                mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Cap1
            End If
            dPAGAR = mCOLLECTION("IMP1").Total - mCOLLECTION("CRED").Total
            If dPAGAR > 0 Then
                mCOLLECTION("51").Total = dPAGAR
                mCOLLECTION("51A").Total = 0
            ElseIf dPAGAR < 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = dPAGAR
            End If
            If mCOLLECTION("51").Capturado() Then
                mCOLLECTION("51").Total = mCOLLECTION("51").Cap1
                mCOLLECTION("51A").Total = 0
            End If
            If mCOLLECTION("51A").Capturado() Then
                mCOLLECTION("51A").Total = mCOLLECTION("51A").Cap1
                mCOLLECTION("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the tariff formula to this period's taxable income alone, with no proration and no
    ''' subtraction of earlier withholding. CRED is zero unless captured.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Honorarios_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS, dSALDOS As Double
        Dim dCREDITO As Double, dPAGAR As Double
        Dim Tabla_Isr As CLS_TABLAS_IMPUESTOS, dCuotaFija As Double, dExcedente As Double
        Dim dLiInferior As Double
        Dim Tabla_Credito As CLS_TABLAS_IMPUESTOS
        Dim Tabla_Subsidio As CLS_TABLAS_IMPUESTOS
        Dim mPer As CLS_PERIODO
        Dim mANUALCLTE As CLS_COLLECTION_CONCEPTOS
        Dim dISPT As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim ConsultaINC As System.Data.DataTable
        Try
            mTrab = mTRABAJADOR
            mCOLLECTION = mCONCEPTOS
            mPer = mPERIODO
            mANUALCLTE = mANUALES
            Dim cDiasProyecta As Double = gPARAMS02.DiasProyecta
            '-----------------------
            'Acumulado _________________________________________________
            Dim DiasLV As Double = mCOLLECTION("DVIG").Total + mCOLLECTION("SEPD").Total + _
                mCOLLECTION("DPEND").Total + _
                mCOLLECTION("DVAC").Total() + mCOLLECTION("DIASC").Total
            DiasLV = DiasLV - mCOLLECTION("DAUS").Total
            Dim DiasInc As Double = mANUALCLTE("DVIG").AcumuladoMensual + mANUALCLTE("SEPD").AcumuladoMensual + _
                mANUALCLTE("DPEND").AcumuladoMensual + mANUALCLTE("DVAC").AcumuladoMensual + mANUALCLTE("DIASC").AcumuladoMensual
            DiasInc = DiasInc - mANUALCLTE("DAUS").AcumuladoMensual
            Dim DiasIncExc As Double = DiasInc + DiasLV
            '     _________________________________________________________
            If mCOLLECTION("PGR1").Total > 0 Then

                'Ingresos gravables del acumulado del año
                dSALDOS = mCOLLECTION("PGR1").Total

                ' A captured PGR1 replaces the base before the tables are looked up.
                If mCOLLECTION("PGR1").Capturado Then
                    mCOLLECTION("PGR1").Total = mCOLLECTION("PGR1").Cap1
                    dSALDOS = mCOLLECTION("PGR1").Total
                End If


                'Obtiene tabla de IMpuesto de acuerdo al monto.
                Tabla_Isr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSALDOS)
                'Obtiene tabla de Credito al salario de acuerdo al monto
                Tabla_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSALDOS)
                'Obtiene tabla de Subsidio para el empleo de acuerdo al monto
                Tabla_Subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSALDOS)

                dLiInferior = Tabla_Isr.LimiteInferior
                dCuotaFija = Tabla_Isr.CuotaFija
                dExcedente = Tabla_Isr.Excedente / 100
                ' The same tariff formula as the salary routine. Example: a base of 12160 with
                ' limit 10000, 21.36 percent and fee 1000 gives 1461.38 as IMP1.
                dISPT = ((dSALDOS - dLiInferior) * dExcedente) + dCuotaFija

                mCOLLECTION("IMP1").Total = dISPT
                If mCOLLECTION("IMP1").Capturado Then
                    mCOLLECTION("IMP1").Total = mCOLLECTION("IMP1").Cap1
                End If

                mCOLLECTION("SUBS").Total = 0

                ' No subsidy applies here, so CRED is zero unless captured, and the net equals
                ' IMP1.
                dCREDITO = 0
                mCOLLECTION("CRED").Total = dCREDITO

                If mCOLLECTION("CRED").Capturado Then
                    mCOLLECTION("CRED").Total = mCOLLECTION("CRED").Cap1
                End If

            Else
                mCOLLECTION("IMP1").Total = 0
                mCOLLECTION("SUBS").Total = 0
                mCOLLECTION("CRED").Total = 0
            End If

            dPAGAR = mCOLLECTION("IMP1").Total - mCOLLECTION("CRED").Total
            If dPAGAR > 0 Then
                mCOLLECTION("51").Total = dPAGAR
                mCOLLECTION("51A").Total = 0
            ElseIf dPAGAR < 0 Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = dPAGAR
            End If
            If mCOLLECTION("51").Capturado() Then
                mCOLLECTION("51").Total = mCOLLECTION("51").Cap1
                mCOLLECTION("51A").Total = 0
            End If
            If mCOLLECTION("51A").Capturado() Then
                mCOLLECTION("51").Total = 0
                mCOLLECTION("51A").Total = mCOLLECTION("51A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Honorarios_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C only from its captured value; without a capture, its Total stays as it was. Exento
    ''' and Gravado are always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLLECTION = mCONCEPTOS
            '     Rutinas de Calculo______________________________________________________
            If mCOLLECTION("51C").Capturado Then
                mCOLLECTION("51C").Total = mCOLLECTION("51C").Cap1
            End If
            mCOLLECTION("51C").Exento = 0
            mCOLLECTION("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51D only from its captured value, the same way, and always clears its Exento and
    ''' Gravado.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLLECTION = mCONCEPTOS
            '     Rutinas de Calculo______________________________________________________
            If mCOLLECTION("51D").Capturado Then
                mCOLLECTION("51D").Total = mCOLLECTION("51D").Cap1
            End If
            mCOLLECTION("51D").Exento = 0
            mCOLLECTION("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    '_________________________________________20031216
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes 51B, the tax on concepts 30, 21 and 29 whose Reglamento is 86. Each concept's
        ' amount is taxed at the marginal rate it adds to a 30-day base salary.
        Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim mISR86 As Integer
        Dim dIngresoDiario As Double
        Dim mIsr_Ene31 As Double, mIsr_Ene30 As Double, mIsr_Ene29 As Double
        Dim mFactor As Double, mSalarioGravado As Double, Factor29e As Double
        Dim mIsr_Dif As Double, mIsr_Proyectado As Double
        Dim IsrBase As New CLS_IMPUESTOS
        Dim Ing_30 As Double, Std30 As Double, Isr_30 As Double, Isr30 As New CLS_IMPUESTOS, mProyectado30 As Double
        Dim Ing_21 As Double, Std21 As Double, Isr_21 As Double, Isr21 As New CLS_IMPUESTOS, mProyectado21 As Double
        Dim Ing_29 As Double, Std29 As Double, Isr_29 As Double, mProyectado29 As Double
        Dim dBase As Double, DiasBase As Integer, IsrReal As Double
        Dim AjusteFactor As Double, Proyeccion As Double, MontoProyeccion As Double
        Try
            mCOLLECTION = mCONCEPTOS
            DiasBase = 30
            ' The base is the daily salary times 30. Example: 300 a day gives 9000, and the tax on
            ' it is the reference for every concept below.
            dBase = mTRABAJADOR.SueldoDiario * DiasBase
            IsrBase.CalculoReglamento113_(dBase)
            If mCOLLECTION("30").Reglamento = 86 Then
                ' A captured 51B short-circuits concept 30. A captured 51D supplies it only when
                ' Cap3 is 1; with any other Cap3, concept 30 contributes zero.
                If mCOLLECTION("51B").Capturado Then
                    Isr_30 = mCOLLECTION("51B").Cap1
                Else
                    If mCOLLECTION("51D").Capturado Then
                        If mCOLLECTION("51D").Cap3 = 1 Then
                            Isr_30 = mCOLLECTION("51D").Cap1
                        End If
                    Else
                        ' The taxable part of concept 30 is its Total less the exempt EX30.
                        MontoProyeccion = mCOLLECTION("30").Total - mCOLLECTION("EX30").Total
                        AjusteFactor = MontoProyeccion / 365 * DiasBase
                        Proyeccion = dBase + AjusteFactor
                        Isr30.CalculoReglamento113_(Proyeccion)
                        IsrReal = Isr30.ISPT - IsrBase.ISPT
                        If AjusteFactor <> 0 Then
                            dIngresoDiario = IsrReal / AjusteFactor
                            ' Marginal rate: the 30-day share of the amount is added to the base,
                            ' and the extra tax is divided by that share. Example: 6000/365 × 30 =
                            ' 493.15; if that adds 50 in tax, the rate is 0.1014, and 6000 ×
                            ' 0.1014 gives 608.33.
                            Isr_30 = MontoProyeccion * dIngresoDiario
                        Else
                            Isr_30 = 0
                        End If
                    End If
                End If
            Else
                Isr_30 = 0
            End If
            If mCOLLECTION("21").Reglamento = 86 Then
                MontoProyeccion = mCOLLECTION("21").Total - mCOLLECTION("EX21").Total
                AjusteFactor = MontoProyeccion / 365 * DiasBase
                Proyeccion = dBase + AjusteFactor
                Isr21.CalculoReglamento113_(Proyeccion)
                IsrReal = Isr21.ISPT - IsrBase.ISPT
                If AjusteFactor <> 0 Then
                    dIngresoDiario = IsrReal / AjusteFactor
                    Isr_21 = MontoProyeccion * dIngresoDiario
                Else
                    Isr_21 = 0
                End If

            Else
                Isr_21 = 0
            End If
            If mCOLLECTION("29").Reglamento = 86 Then
                ' Concept 29 subtracts no exempt part and reuses the Isr21 object, which is
                ' recalculated here before its ISPT is read.
                MontoProyeccion = mCOLLECTION("29").Total
                AjusteFactor = MontoProyeccion / 365 * DiasBase
                Proyeccion = dBase + AjusteFactor
                Isr21.CalculoReglamento113_(Proyeccion)
                IsrReal = Isr21.ISPT - IsrBase.ISPT
                If AjusteFactor <> 0 Then
                    dIngresoDiario = IsrReal / AjusteFactor
                    Isr_29 = MontoProyeccion * dIngresoDiario
                Else
                    Isr_29 = 0
                End If

            Else
                Isr_29 = 0
            End If
            If mCOLLECTION("51B").Capturado Then
                mCOLLECTION("51B").Total = mCOLLECTION("51B").Cap1
            Else
                ' The three results are summed and floored at zero unless 51B was captured.
                mCOLLECTION("51B").Total = Isr_30 + Isr_21 + Isr_29
                If mCOLLECTION("51B").Total < 0 Then
                    mCOLLECTION("51B").Total = 0
                End If
            End If
            ' In a period that is IsEspecial but not IsEspecial2, the regular withholding concepts
            ' are zeroed. This overwrites whatever the ISPT routines above stored in them.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOLLECTION("51A").Total = 0
                mCOLLECTION("51").Total = 0
                mCOLLECTION("IMP1").Total = 0
                mCOLLECTION("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    ' A captured 51D with Cap3 of 0 takes Cap1. Any other Cap3 sets a token 0.01,
                    ' and an uncaptured 51D is left unchanged.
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
