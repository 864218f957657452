' Computes withholding and deduction concepts for one worker and one period by reading and
' rewriting entries of a concept collection keyed by code strings, while a second collection
' supplies month-to-date accumulations. The income routines apply a bracket formula from table
' lookups, which is the excess over a lower limit times a percentage plus a fixed quota, and then
' split the net amount between concept 51 (positive) and 51A (negative). Other routines compute a
' spread tax for items marked with rule 86, move a captured annual adjustment into 890Z or 590Z,
' build a contribution total from a dated rate table, and mirror concept 42 into a savings fund.
' In most routines a captured value (Capturado with Cap1) overrides the computed one. Each method
' catches its own exceptions and shows them in a message box, so results travel only through the
' mutated concepts.
Option Strict Off
Option Explicit On

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Outside month end, the combined month-to-date income is scaled to a DiasProyecta-day base,
    ''' and the tax on that base is prorated to the days worked. At month end, the whole month's
    ''' income is taxed unscaled and the IMP1 already accumulated is subtracted, so the last period
    ''' trues up the month. The function returns no value; IMP1, SUBS, CRED, 51, 51A and possibly
    ''' 800 are written into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim netoGravable112 As Double
                Dim ISR_De_Ingresos As Double

                Dim ie As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Holds the projection day count from gPARAMS02, not a salary. It serves as the
                ' divisor that scales income to a projected month and later prorates the tax back.
                Dim sueldoDiario As Double = gPARAMS02.DiasProyecta

                Dim diasTrabajados As Double
                Dim diasAcumulados As Double
                Dim diasTotales As Double

                ' Worked days are DVIG + SEPD + DPEND + DVAC + DIASC − DAUS. For example, 15
                ' vigent days with 1 absence give 14.
                diasTrabajados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                diasTrabajados -= .Item("DAUS").Total

                'Ahora sumando dias acumulados
                diasAcumulados = ie.Item("DVIG").AcumuladoMensual + ie.Item("SEPD").AcumuladoMensual + ie.Item("DPEND").AcumuladoMensual + ie.Item("DVAC").AcumuladoMensual + ie.Item("DIASC").AcumuladoMensual
                diasAcumulados -= ie.Item("DAUS").AcumuladoMensual

                ' diasTotales is used only as the divisor in the non-month-end branch, so the
                ' accumulated days must match the accumulated income they average.
                diasTotales = diasTrabajados + diasAcumulados

                ' Tax and subsidy are computed only when PGR1 plus PSGR is positive. Otherwise the
                ' three concepts are zeroed, but the 51/51A split further down still runs on those
                ' zeros.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        ' At month end no scaling is applied because the table is applied to the
                        ' full month's income. The base is 0 when no days were worked in this
                        ' period.
                        netoGravable112 = IIf(diasTrabajados > 0, ie.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + ie.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' The accumulated plus current taxable income is divided by the
                        ' month-to-date days, current period included, and scaled to
                        ' DiasProyecta. For example, 6,000 + 6,000 = 12,000, divided by 30 days
                        ' (15 accumulated plus 15 current) and multiplied by 30.4, gives 12,160.
                        netoGravable112 = IIf(diasTrabajados > 0, (((ie.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + ie.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total)) / diasTotales * sueldoDiario), 0)
                    End If
                    ' A captured PGR1 replaces both the concept total and the taxable base. The
                    ' base then excludes PSGR and all accumulated income.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        netoGravable112 = .Item("PGR1").Total
                    End If

                    ' Each lookup returns the table row for the base amount. Row 113 drives the
                    ' tax and row 115 supplies the subsidy quota.
                    Dim tablaImpuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(netoGravable112)
                    Dim tablaImpuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(netoGravable112)
                    Dim tablaImpuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(netoGravable112)

                    Dim mLimiteInferior As Double = tablaImpuesto113.LimiteInferior
                    Dim mCUOTA_FIJA As Double = tablaImpuesto113.CuotaFija
                    Dim mExcedente As Double = tablaImpuesto113.Excedente / 100

                    ' Example: base 12,160, lower limit 10,000, rate 20 (0.20) and fixed quota
                    ' 1,000 give 2,160 × 0.20 + 1,000 = 1,432.
                    ISR_De_Ingresos = (netoGravable112 - mLimiteInferior) * mExcedente + mCUOTA_FIJA

                    ' At month end the result becomes the month's remaining tax and can go
                    ' negative when more was already withheld. Otherwise it is prorated, for
                    ' example 1,432 / 30.4 × 15 days = 706.58.
                    If mPERIODO.IsMesFin Then
                        ISR_De_Ingresos -= (ie.Item("IMP1").AcumuladoMensual)
                    Else
                        ISR_De_Ingresos = (ISR_De_Ingresos / sueldoDiario) * diasTrabajados
                    End If

                    .Item("IMP1").Total = ISR_De_Ingresos

                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    'subsidio causado VALOR DIRECTO DE LA TABLA
                    .Item("SUBS").Total = 0

                    'subsidio al empleo VALOR DIRECTO DE LA TABLA
                    Dim subsidio_al_empleo As Double = tablaImpuesto115.CuotaFija

                    ' At month end the subsidy already credited is removed and the remainder is
                    ' prorated over mPERIODO.Dias. In other periods the full quota is prorated
                    ' over the projection day count.
                    If mPERIODO.IsMesFin Then
                        subsidio_al_empleo -= ie.Item("CRED").AcumuladoMensual
                        subsidio_al_empleo = subsidio_al_empleo / mPERIODO.Dias * diasTrabajados
                    Else
                        subsidio_al_empleo = subsidio_al_empleo / sueldoDiario * diasTrabajados
                    End If

                    .Item("CRED").Total = subsidio_al_empleo

                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1


                Else

                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0

                End If

                ' A positive net goes to 51 and a negative net goes to 51A with its sign kept. A
                ' net of exactly zero leaves both concepts as they were.
                Dim credito As Double = (.Item("IMP1").Total) - (.Item("CRED").Total)

                If credito > 0 Then
                    .Item("51").Total = credito
                    .Item("51A").Total = 0
                ElseIf credito < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = credito
                End If

                ' The month-end adjustment runs only when PERC is positive. It recounts days
                ' without DIASC and treats DINCAP as a magnitude whatever its sign.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' DiasDelMes is the calendar length of the month containing the period start,
                    ' for example 31 for a period starting in a 31-day month.
                    Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim DiasQuincena As Double = 0

                    'DIAS DE LA QUINCENA
                    DiasQuincena += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    ' Taking the absolute value means a DINCAP stored as −3 still removes 3 days.
                    DiasQuincena = (DiasQuincena) - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    DiasQuincena += ie.Item("DVIG").AcumuladoMensual + ie.Item("SEPD").AcumuladoMensual + ie.Item("DPEND").AcumuladoMensual + ie.Item("DVAC").AcumuladoMensual
                    DiasQuincena = (DiasQuincena) - (ie.Item("DAUS").AcumuladoMensual + IIf(ie.Item("DINCAP").AcumuladoMensual < 0, ie.Item("DINCAP").AcumuladoMensual * -1, ie.Item("DINCAP").AcumuladoMensual))

                    ' When the worker allows a refund and the month's tax came out negative, the
                    ' refund goes to 800 as a positive amount. The subsidy is then prorated over
                    ' calendar days and written negative into 51A, replacing the earlier split.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then

                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = ((.Item("CRED").Total) / (DiasDelMes) * DiasQuincena) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If


                End If

                ' Captured overrides are applied last. If both 51 and 51A are captured, the 51A
                ' block runs second, so 51 ends at 0 and 51A takes its Cap1.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With

        Catch ex As Exception
            ' The error is reported with the worker's key. Any concepts already written before the
            ' failure keep their values.
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month by multiplying the current PGR1 by the periods still remaining in the
    ''' month, including this one, and adding the accumulated PGR1. The accumulated IMP1 and CRED
    ''' are then subtracted from the table results, and the rest is spread evenly over those
    ''' remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim mA_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            '
            Dim mLimiteInferior, mCUOTA_FIJA, mExcedente, subsidio_al_empleo As Double
            Dim ISR_De_Ingresos As Double
            Dim rOpcionPago As Double
            Dim tablaImpuesto113 As CLS_TABLAS_IMPUESTOS
            Dim tablaImpuesto114 As CLS_TABLAS_IMPUESTOS
            Dim tablaImpuesto115 As CLS_TABLAS_IMPUESTOS

            ' Example: with 2 periods in the month, the first period gives 2 − 1 + 1 = 2 and the
            ' second gives 1. Non-positive results are forced to 1, which avoids dividing by zero
            ' later.
            Dim Periodos As Integer = mP_.SecuenciasMes - mP_.SecuenciaActual + 1
            If Periodos <= 0 Then
                Periodos = 1
            End If

            ' A captured PGR1 is taken as the full monthly base and is not multiplied or
            ' accumulated. Otherwise, for example, 6,000 × 2 + 0 = 12,000 in the first period, and
            ' 6,000 × 1 + 6,000 = 12,000 in the second.
            If mC_("PGR1").Capturado Then

                mC_("PGR1").Total = mC_("PGR1").Cap1
                rOpcionPago = mC_("PGR1").Total
            Else
                rOpcionPago = mC_("PGR1").Total * Periodos + mA_("PGR1").AcumuladoMensual
            End If

            ' Only PGR1 gates this branch; PSGR plays no part in the projection.
            If mC_("PGR1").Total > 0 Then

                tablaImpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(rOpcionPago)
                tablaImpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(rOpcionPago)
                tablaImpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(rOpcionPago)

                If mC_("IMP1").Capturado Then
                    mC_("IMP1").Total = mC_("IMP1").Cap1
                Else

                    mLimiteInferior = tablaImpuesto113.LimiteInferior
                    mCUOTA_FIJA = tablaImpuesto113.CuotaFija
                    mExcedente = tablaImpuesto113.Excedente / 100

                    ISR_De_Ingresos = ((rOpcionPago - mLimiteInferior) * mExcedente) + mCUOTA_FIJA

                    ' The bracket tax on the projected month, minus the tax already withheld this
                    ' month, is what remains to be collected.
                    mC_("IMP1").Total = ISR_De_Ingresos - mA_("IMP1").AcumuladoMensual

                End If


                If mC_("CRED").Capturado Then
                    mC_("CRED").Total = mC_("CRED").Cap1
                Else
                    subsidio_al_empleo = tablaImpuesto115.CuotaFija
                    mC_("CRED").Total = subsidio_al_empleo - mA_("CRED").AcumuladoMensual
                End If

                ' Remaining amounts are split evenly, so 1,000 left over 2 periods gives 500 now.
                ' Captured IMP1 and CRED values are divided by Periodos as well.
                mC_("IMP1").Total = mC_("IMP1").Total / Periodos
                mC_("CRED").Total = mC_("CRED").Total / Periodos

            Else
                mC_("IMP1").Total = 0
                mC_("CRED").Total = 0
                mC_("SUBS").Total = 0
            End If

            ' The split follows the same rule as d_51_ISPT_: positive to 51, negative to 51A, and
            ' zero leaves both untouched. The captured overrides then apply in the same order.
            Dim Credito As Double = (mC_("IMP1").Total) - (mC_("CRED").Total)

            If Credito > 0 Then
                mC_("51").Total = Credito
                mC_("51A").Total = 0
            ElseIf Credito < 0 Then
                mC_("51").Total = 0
                mC_("51A").Total = Credito
            End If

            If mC_("51").Capturado Then
                mC_("51").Total = mC_("51").Cap1
                mC_("51A").Total = 0
            End If

            If mC_("51A").Capturado Then
                mC_("51A").Total = mC_("51A").Cap1
                mC_("51").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta" & " (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work is delegated to MOD_FUNCIONES, passing the operation code through
            ' unchanged.
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is delegated to MOD_FUNCIONES. This variant takes no accumulated
            ' concepts.
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies a captured Cap1 into 51C. 51C's own Exento and Gravado are always reset to 0,
    ''' whether or not it was captured.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Behaves like d_51C_ISR_INDEM_ for concept 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

#Region "REGLAMENTO 86"

    ''' <summary>
    ''' Taxes the taxable parts of concepts 30 and 21, and the full amount of 29, by spreading each
    ''' amount over 365 days and adding 30 days' worth to a 30-day salary. The tax increase over the
    ''' salary alone is converted into a rate per unit of spread income. That rate is applied to the
    ''' full item, and the results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim impISR1 As New CLS_IMPUESTOS
        Dim impISR2 As New CLS_IMPUESTOS
        Dim impISR As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                Dim IMPISR4 As Double
                Dim IMPISR5 As Double
                Dim IMPISR6 As Double
                Dim SUELDOUT86 As Double
                Dim SUELDOGRAV86 As Double
                Dim SUELDOGRAV86ISR As Double
                Dim dias86 As Double
                Dim SUELDOGRAV86_2 As Double
                Dim dias86_2 As Double
                Dim SUELDOGRAV86ISR_2 As Double
                Dim impuestoSBC_Base86 As Double
                Dim impuestoSBC_Base86Vac As Double

                Dim dias As Integer

                dias = 30

                ' The reference monthly base is the daily salary times 30. Its tax in impISR1 is
                ' subtracted from each item's combined tax.
                SUELDOUT86 = mTRABAJADOR.SueldoDiario * dias

                impISR1.CalculoReglamento113SinSubsEmp_(SUELDOUT86)

                If .Item("30").Reglamento = 86 Then

                    If .Item("51B").Capturado Then
                        IMPISR4 = .Item("51B").Cap1
                    Else
                        ' Example: a taxable amount of 3,650 gives 3,650 / 365 × 30 = 300 of
                        ' spread income. If the tax rises by 60, the rate is 60 / 300 = 0.2, and
                        ' IMPISR4 = 3,650 × 0.2 = 730.
                        SUELDOGRAV86 = .Item("30").Total - .Item("EX30").Total
                        dias86 = (SUELDOGRAV86 / 365) * dias
                        SUELDOGRAV86ISR = SUELDOUT86 + (dias86)
                        impISR2.CalculoReglamento113SinSubsEmp_(SUELDOGRAV86ISR)

                        impuestoSBC_Base86 = impISR2.ISPT - impISR1.ISPT

                        ' A zero spread, meaning nothing taxable, skips the division and yields 0.
                        If dias86 <> 0 Then
                            impuestoSBC_Base86Vac = impuestoSBC_Base86 / dias86
                            IMPISR4 = SUELDOGRAV86 * impuestoSBC_Base86Vac
                        Else
                            IMPISR4 = 0
                        End If

                        ' A captured nonzero amount in 890Z or 590Z suppresses the tax computed
                        ' for concept 30. It does not affect the amounts for 21 or 29.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            IMPISR4 = 0
                        End If
                    End If
                Else
                    IMPISR4 = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    SUELDOGRAV86_2 = .Item("21").Total - .Item("EX21").Total
                    dias86_2 = (SUELDOGRAV86_2 / 365) * dias
                    SUELDOGRAV86ISR_2 = SUELDOUT86 + (dias86_2)
                    impISR.CalculoReglamento113SinSubsEmp_(SUELDOGRAV86ISR_2)

                    impuestoSBC_Base86 = impISR.ISPT - impISR1.ISPT

                    If dias86_2 <> 0 Then
                        impuestoSBC_Base86Vac = impuestoSBC_Base86 / dias86_2
                        IMPISR5 = SUELDOGRAV86_2 * impuestoSBC_Base86Vac
                    Else
                        IMPISR5 = 0
                    End If
                Else
                    IMPISR5 = 0
                End If

                ' Unlike 30 and 21, no exempt part is subtracted here; the whole total of 29 is
                ' spread.
                If .Item("29").Reglamento = 86 Then
                    SUELDOGRAV86_2 = .Item("29").Total
                    dias86_2 = (SUELDOGRAV86_2 / 365) * dias
                    SUELDOGRAV86ISR_2 = SUELDOUT86 + (dias86_2)
                    ' impISR is reused for 21 and 29. Its ISPT is read immediately after each
                    ' calculation, so the second call does not disturb the first result.
                    impISR.CalculoReglamento113SinSubsEmp_(SUELDOGRAV86ISR_2)

                    impuestoSBC_Base86 = impISR.ISPT - impISR1.ISPT

                    If dias86_2 <> 0 Then
                        impuestoSBC_Base86Vac = impuestoSBC_Base86 / dias86_2
                        IMPISR6 = SUELDOGRAV86_2 * impuestoSBC_Base86Vac
                    Else
                        IMPISR6 = 0
                    End If
                Else
                    IMPISR6 = 0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' A captured 51B is used as given. A computed sum below zero is raised to 0.
                    .Item("51B").Total = IMPISR4 + IMPISR5 + IMPISR6
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' In a period that is special but not special2, 51, 51A, IMP1 and CRED are zeroed.
                ' Any values placed there earlier in the same run are discarded.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0

                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Moves a captured 51D amount into the adjustment concepts. A negative Cap1 goes to 890Z as a
    ''' positive amount, and a positive Cap1 goes to 590Z; a Cap1 of 0 moves nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '
            With mCONCEPTOS("51D")
                If .Capturado Then
                    '
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = (.Cap1 * -1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If
                    '
                    mCONCEPTOS("51D").Cap1 = 0
                    ' 51D is fully cleared and Capturado is reset, so running this again does not
                    ' transfer the same amount twice. It also means d_51D_ISR_AJUSTE_ANUAL_ finds
                    ' nothing captured if it runs afterwards.
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    '
                    mCONCEPTOS("51D").Capturado = False
                    '
                End If
            End With
            '
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the contribution in concept 52 from the integrated salary, day counts reduced by
    ''' incapacity-type days, and percentage rates from the newest applicable row of dbPORCIMSS. The
    ''' capped parts are also stored separately in 52A. A captured value, or a daily salary below
    ''' the threshold, bypasses the calculation.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try

            With mCONCEPTOS

                Dim CuotaIMSS As CLS_CONCEPTO

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                ' The reference amount is either the daily UMA or the minimum wage, depending on
                ' whether concept 52 is flagged "SI".
                Dim UMA As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_O As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim diasMesProrrateo As Integer
                diasMesProrrateo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Accumulated absences net of incapacity-type days keep only the part beyond 7.
                ' For example, 10 − 2 = 8 leaves 1, and anything under 7 leaves 0.
                Dim AjusteDiasIncApartir8 As Integer = mANUALES("DAUS").AcumuladoMensual

                AjusteDiasIncApartir8 -= (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
                If AjusteDiasIncApartir8 >= 7 Then
                    AjusteDiasIncApartir8 = AjusteDiasIncApartir8 - 7
                Else
                    AjusteDiasIncApartir8 = 0
                End If

                ' The current period's absences net of incapacity-type days are also subtracted
                ' from the days used for the last two contribution terms.
                Dim AjusteDiasIncApartir8_mas_pagados As Integer = .Item("DAUS").Total
                AjusteDiasIncApartir8_mas_pagados -= (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                Dim diasIncApartir8 As Integer = AjusteDiasIncApartir8 + AjusteDiasIncApartir8_mas_pagados

                diasIncApartir8 = IIf(diasIncApartir8 < 0, 0, diasIncApartir8)


                Dim diasMensualesConfianzaSinGratificacion As Integer = .Item("DVIG").Total + .Item("DPEND").Total

                Dim PrimaVacPagada As Integer = 0
                ' Adds one day at the end of a 31-day month for quincenal or monthly periods of
                ' "C" workers, when PagoConfianza is on and the operation is "N".
                If diasMesProrrateo = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then PrimaVacPagada = 1

                CuotaIMSS = mCONCEPTOS("52")

                diasMensualesConfianzaSinGratificacion = diasMensualesConfianzaSinGratificacion + PrimaVacPagada

                ' The first three day counts remove only the incapacity-type days. diasAyuda and
                ' diasINFONAVIT also remove the current net absences, and every count is floored
                ' at 0.
                Dim diasIMSS As Integer = (diasMensualesConfianzaSinGratificacion) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim diasRiesgo As Integer = (diasMensualesConfianzaSinGratificacion) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim diasRetiro As Integer = (diasMensualesConfianzaSinGratificacion) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim diasAyuda As Integer = (diasMensualesConfianzaSinGratificacion) - AjusteDiasIncApartir8_mas_pagados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim diasINFONAVIT As Integer = (diasMensualesConfianzaSinGratificacion) - AjusteDiasIncApartir8_mas_pagados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                diasIMSS = IIf(diasIMSS < 0, 0, diasIMSS)
                diasRiesgo = IIf(diasRiesgo < 0, 0, diasRiesgo)
                diasRetiro = IIf(diasRetiro < 0, 0, diasRetiro)
                diasAyuda = IIf(diasAyuda < 0, 0, diasAyuda)
                diasINFONAVIT = IIf(diasINFONAVIT < 0, 0, diasINFONAVIT)


                ' A nonzero Cap1 sets the total and is also added to DNOM. Cap2 or Cap3 are used
                ' in that order when Cap1 is 0, but they do not touch DNOM.
                If CuotaIMSS.Capturado Then

                    If CuotaIMSS.Cap1 <> 0 Then
                        CuotaIMSS.Total = CuotaIMSS.Cap1
                        mCONCEPTOS("DNOM").Total += CuotaIMSS.Cap1
                    ElseIf CuotaIMSS.Cap2 <> 0 Then
                        CuotaIMSS.Total = CuotaIMSS.Cap2
                    ElseIf CuotaIMSS.Cap3 <> 0 Then
                        CuotaIMSS.Total = CuotaIMSS.Cap3
                    Else
                        CuotaIMSS.Total = 0
                    End If

                Else

                    ' Workers whose daily salary is below the minimum wage times 1.0452 get a zero
                    ' contribution, and 52A is left unchanged.
                    If Trabajador.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        .Item("52").Total = 0
                    Else

                        '-------------------------------------------------------------------------------------
                        'Calculo de Base de cotización 
                        Dim vac As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        Dim pv As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / diasMensualesConfianzaSinGratificacion

                        Dim SDI As Double = Trabajador.SueldoIntegrado

                        'PORCENTAJES IMSS (SBC)
                        Dim drTabla() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")


                        Dim cpt As Double
                        Dim pdt As Double
                        Dim crpt As Double
                        Dim ivt As Double
                        Dim cvt As Double
                        Dim cvst As Integer
                        Dim ivst As Integer

                        ' drTabla holds the rows dated up to now, newest first, so row 0 is the
                        ' latest rate set. Null columns become 0, and with no row at all every
                        ' rate stays 0, so each term below is 0.
                        If drTabla.Length > 0 Then
                            Dim row As DataRow = drTabla(0)
                            cpt = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                            pdt = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                            crpt = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                            ivt = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                            cvt = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                            cvst = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                            ivst = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                        End If


                        ' Only the integrated salary above three times the reference is charged.
                        ' For example, (500 − 300) × 1.1% × 15 days = 33, and a salary below the
                        ' threshold gives a negative value that is clamped to 0.
                        Dim cai As Double = ((SDI - (UMA * 3)) * (cpt / 100)) * diasIMSS

                        If cai < 0 Then cai = 0

                        Dim rg As Double = SDI * (pdt / 100) * diasRiesgo
                        Dim rt As Double = SDI * (crpt / 100) * diasRetiro

                        Dim izv As Double

                        ' The salary base for this term is capped at ivst times the reference. For
                        ' example, with ivst 25 and a reference of 100, any salary from 2,500 up
                        ' is charged as 2,500.
                        If Trabajador.SueldoIntegrado >= (ivst * UMA) Then
                            izv = UMA * ivst * (ivt / 100) * diasAyuda
                        Else
                            izv = Trabajador.SueldoIntegrado * (ivt / 100) * diasAyuda
                        End If

                        Dim cvs As Double

                        ' Works the same way as the previous capped term, with the cvst cap, the
                        ' cvt rate and diasINFONAVIT days.
                        If Trabajador.SueldoIntegrado >= (cvst * UMA) Then
                            cvs = UMA * cvst * (cvt / 100) * diasINFONAVIT
                        Else
                            cvs = Trabajador.SueldoIntegrado * (cvt / 100) * diasINFONAVIT
                        End If

                        If cai < 0 Then cai = 0

                        ' 52 holds all five terms, while 52A holds only the two capped terms.
                        .Item("52").Total = cai + rg + rt + izv + cvs

                        .Item("52A").Total = izv + cvs

                    End If
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Behaves like d_51C_ISR_INDEM_ for concept 53A.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-fund concepts 54 and 54A to the same amount: a captured Cap1 of 54, or
    ''' otherwise the total of concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                If .Item("54").Capturado Then

                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1

                Else

                    If .Item("54").Capturado Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    Else

                        ' Both concepts mirror concept 42, so this must run after 42 has its total
                        ' for the period.
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total


                        ' Balances are copied only when a saved balance exists for the code.
                        ' Otherwise the concept keeps whatever balance it already had.
                        If mSALDOS("54") IsNot Nothing Then
                            .Item("54").Saldo = mSALDOS("54").Saldo
                        End If

                        If mSALDOS("54A") IsNot Nothing Then
                            .Item("54A").Saldo = mSALDOS("54A").Saldo
                        End If

                    End If

                End If


            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

End Class
