' Fills payroll concept totals for one worker and period. Each method reads and writes entries of
' the shared mCONCEPTOS collection by code, and a concept flagged Capturado has its hand-entered
' Cap1 replace the computed Total. The income-tax methods take a taxable base and compute tax from
' the 113 bracket table as (base − LimiteInferior) × Excedente% + CuotaFija, with a credit from
' the 115 table's CuotaFija. They put the tax minus credit into 51 when positive or 51A when
' negative, using month-to-date figures from mANUALES.AcumuladoMensual. Methods that read another
' concept's Total depend on that concept being computed first. Exceptions are shown in a message
' box and swallowed, and no method sets a return value, so every call returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total keeps whatever was already there. Exento is
    ''' forced to 0, so Gravado always equals the full Total.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            ' The exception is swallowed, so values assigned before the failure stay in the
            ' collection.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z changes Total, and Exento and Gravado are left untouched. Without a
    ''' capture, a Total written earlier, for example by d_51D_AjusteAnualIspt, survives this
    ''' method.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as 890Z: a Total set by d_51D_AjusteAnualIspt from a positive annual adjustment is
    ''' kept unless 590Z itself is captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as concept 46: captured Cap1 wins, the whole Total counts as Gravado, and Exento is 0.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links 53 and 45 in both directions. A captured 53 is also pushed into 45's Total; otherwise
    ''' 53 copies 45, so 45 must already hold its value. Example: 45 = 800 and 53 not captured gives
    ''' 53 = 800; 53 captured at 500 sets both to 500.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-projection ISR. Taxable income so far this month is averaged per taxable day and
    ''' projected to DiasProyecta days, or taken as actual on the month's last payroll. The tax and
    ''' credit found for that amount are then scaled back to this payroll's days before being split
    ''' into 51/51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim ISR As Double
                Dim ImporteCREDITO As Double
                ' Used as a divisor below; with Double arithmetic a 0 yields Infinity or NaN
                ' rather than an exception.
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim SDISR As Double

                ' Taxable days in this payroll: sum of the day concepts minus absences (DAUS).
                SDISR = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DVAA").Total + .Item("SEPVA").Total)
                SDISR = SDISR - .Item("DAUS").Total

                Dim AC_SDISR As Double
                ' The same day count accumulated earlier in the month.
                AC_SDISR = (mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual + mANUALES("DVAA").AcumuladoMensual + mANUALES("SEPVA").AcumuladoMensual)
                AC_SDISR = AC_SDISR - mANUALES("DAUS").AcumuladoMensual

                Dim SDISR_TOTAL As Double
                SDISR_TOTAL = SDISR + AC_SDISR

                Dim PERCEPCION As Double
                ' Tax is computed only when this payroll has taxable income (PGR1 + PSGR). The
                ' test uses PGR1's Total before any capture override below.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        'última nómina
                        PERCEPCION = mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total
                    Else
                        ' Daily average × DiasProyecta. Example: 10000 of income over 20 days (10
                        ' accumulated + 10 now) → 500/day × 30 = 15000. A zero SDISR_TOTAL gives
                        ' Infinity or NaN.
                        PERCEPCION = (mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total) / SDISR_TOTAL * DiasProyecta
                    End If

                    ' A captured PGR1 replaces both its Total and the base, discarding the
                    ' projection computed above.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PERCEPCION = .Item("PGR1").Total
                    End If

                    ' IMPUESTOS (113) feeds the tax and IMPUESTOS115's CuotaFija feeds the credit,
                    ' all looked up with the same base.
                    Dim IMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION)
                    Dim IMPUESTOS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION)
                    Dim IMPUESTOS115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION)

                    LimiteInferior = IMPUESTOS.LimiteInferior
                    CuotaFija = IMPUESTOS.CuotaFija
                    ' Excedente is stored as a percentage. Example: base 15000, LimiteInferior
                    ' 10000, Excedente 20, CuotaFija 1000 → 5000 × 0.20 + 1000 = 2000.
                    Excedente = IMPUESTOS.Excedente / 100
                    ISR = (PERCEPCION - LimiteInferior) * Excedente + CuotaFija
                    ' Last payroll: monthly tax minus tax already withheld this month. Otherwise
                    ' the projected monthly tax is prorated to this payroll's days, for example
                    ' 2000 / 30 × 15 = 1000.
                    If mPERIODO.IsMesFin Then
                        'última nómina
                        ISR = ISR - mANUALES("IMP1").AcumuladoMensual
                    Else
                        ISR = ISR / DiasProyecta * SDISR
                    End If
                    .Item("IMP1").Total = ISR
                    ' A captured IMP1 overrides the computed tax only after it has been
                    ' calculated.
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1
                    .Item("SUBS").Total = 0

                    ImporteCREDITO = IMPUESTOS115.CuotaFija
                    ' On the last payroll, the credit already given this month is subtracted and
                    ' the remainder prorated by mPERIODO.Dias and this payroll's days. Otherwise
                    ' the credit is prorated by DiasProyecta, like the tax.
                    If mPERIODO.IsMesFin = True Then
                        'última nómina
                        ImporteCREDITO = ImporteCREDITO - mANUALES("CRED").AcumuladoMensual
                        ImporteCREDITO = ImporteCREDITO / mPERIODO.Dias * SDISR
                    Else
                        ImporteCREDITO = ImporteCREDITO / DiasProyecta * SDISR
                    End If

                    .Item("CRED").Total = ImporteCREDITO

                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1

                Else
                    ' No taxable income: tax, subsidy and credit are all zeroed.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim DIFERENCIA As Double
                ' A positive difference becomes withheld tax in 51; a negative one is stored as a
                ' negative amount in 51A. When it is exactly 0, neither concept is written and
                ' both keep their previous values.
                DIFERENCIA = .Item("IMP1").Total - .Item("CRED").Total

                If DIFERENCIA > 0 Then
                    .Item("51").Total = DIFERENCIA
                    .Item("51A").Total = 0
                ElseIf DIFERENCIA < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = DIFERENCIA
                End If

                ' Month-end correction, only when PERC is positive. DiasMes is the calendar length
                ' (28–31) of the month containing FechaInicial.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim SDISR_CREDITO As Double = 0
                    ' Days for the credit: like SDISR but without DIASC, DVAA and SEPVA, and also
                    ' subtracting incapacity days (DINCAP, taken as an absolute value), for both
                    ' this payroll and the month so far.
                    SDISR_CREDITO = SDISR_CREDITO + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    SDISR_CREDITO = SDISR_CREDITO - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    SDISR_CREDITO = SDISR_CREDITO + mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    SDISR_CREDITO = SDISR_CREDITO - (mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual))

                    ' With refunds enabled, a negative tax is turned into a positive amount in
                    ' 800, 51 is cleared, and 51A becomes the negative credit prorated by DiasMes
                    ' and SDISR_CREDITO.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / DiasMes * SDISR_CREDITO * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured 51 or 51A override the split. 51A is checked last, so if both are
                ' captured 51A keeps its Cap1 and 51 ends at 0.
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
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant that projects by pay sequences instead of days. The month's tax is estimated from
    ''' current income repeated over the remaining sequences, and only an equal share is charged
    ''' now.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim ISR As Double
                Dim ImporteCREDITO As Double
                Dim PERCEPCION_PROYECTADA As Double

                '...SECUENCIAS PENDIENTES...
                Dim Secuencias As Integer
                ' Remaining sequences including the current one: SecuenciasMes 4 and
                ' SecuenciaActual 2 → 3. It is clamped to 1 so the later divisions never use 0 or
                ' a negative count.
                Secuencias = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If Secuencias <= 0 Then Secuencias = 1

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PERCEPCION_PROYECTADA = .Item("PGR1").Total
                Else
                    ' Projected monthly income. Example: 5000 × 3 remaining + 5000 accumulated =
                    ' 20000. Only PGR1 counts here, unlike d_51_ISPT_, which also adds PSGR.
                    PERCEPCION_PROYECTADA = .Item("PGR1").Total * Secuencias + mANUALES("PGR1").AcumuladoMensual
                End If

                ' Tested after the capture override, so a captured PGR1 of 0 skips the tax.
                If .Item("PGR1").Total > 0 Then
                    Dim IMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION_PROYECTADA)
                    Dim IMPUESTOS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION_PROYECTADA)
                    Dim IMPUESTOS115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION_PROYECTADA)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = IMPUESTOS.LimiteInferior
                        CuotaFija = IMPUESTOS.CuotaFija
                        Excedente = IMPUESTOS.Excedente / 100
                        ISR = (PERCEPCION_PROYECTADA - LimiteInferior) * Excedente + CuotaFija
                        ' Monthly tax minus tax already withheld this month is what remains to be
                        ' charged.
                        .Item("IMP1").Total = ISR - mANUALES("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ImporteCREDITO = IMPUESTOS115.CuotaFija
                        .Item("CRED").Total = ImporteCREDITO - mANUALES("CRED").AcumuladoMensual
                    End If

                    ' Captured and computed values alike are spread evenly over the remaining
                    ' sequences; for example, 3000 remaining / 3 = 1000 now.
                    .Item("IMP1").Total = .Item("IMP1").Total / Secuencias
                    .Item("CRED").Total = .Item("CRED").Total / Secuencias
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim DIFERENCIA As Double
                ' Same split as d_51_ISPT_: a zero difference leaves 51 and 51A untouched.
                DIFERENCIA = .Item("IMP1").Total - .Item("CRED").Total

                If DIFERENCIA > 0 Then
                    .Item("51").Total = DIFERENCIA
                    .Item("51A").Total = 0
                ElseIf DIFERENCIA < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = DIFERENCIA
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                ' 51A is applied last, so it wins when both 51 and 51A are captured.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only wraps CalculaISRNominaIncisoCMixto, passing Operacion through, so any exception it
    ''' raises is shown instead of propagating.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only wraps CalculaISRNominaSegunTabla with the same message-box error handling.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value becomes Total. Exento and Gravado are both set to 0, so the amount counts
    ''' as neither exempt nor taxable income.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '...VERIFICA SI EL CONCEPTO ESTA CAPTURADO...
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 51C. After d_51D_AjusteAnualIspt has run, 51D is no longer captured, so this method
    ''' leaves its Total at 0.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '...VERIFICA SI EL CONCEPTO ESTA CAPTURADO...
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional tax for irregular payments. Monthly salary is daily salary × 30. For each of
    ''' concepts 30, 21 and 29 marked Reglamento 86, AG is spread as FA = AG / 365 × 30, and the
    ''' extra tax of salary + FA over salary alone gives a rate IA / FA applied to all of AG.
    ''' Example: AG 36500 → FA 3000; extra tax 600 → rate 0.2 → 7300. The contributions are summed
    ''' into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim LaAlta As Integer = 30
        Dim SD As Double
        Dim AG As Double
        Dim PR As Double
        Dim FA As Double
        Dim AI As Double
        Dim IA As Double
        Dim [IS] As Double
        Dim DP As Double
        Dim ID As Double
        ' ImpCalc holds the salary-only tax that every contribution is measured against.
        ' ImpCalcS86 is reused for concepts 21 and 29, each call replacing its ISPT.
        Dim ImpCalc As New CLS_IMPUESTOS
        Dim ImpCalcP86 As New CLS_IMPUESTOS
        Dim ImpCalcS86 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                LaAlta = 30

                'Sueldo Registrado
                SD = mTRABAJADOR.SueldoDiario * LaAlta

                'Calculo de ISR con sueldo Registrado
                ImpCalc.CalculoReglamento113SinSubsEmp_(SD)

                'Calculando la Aportación de ISR del Concepto 30
                If .Item("30").Reglamento = 86 Then
                    ' When 51B is captured, the concept-30 calculation is skipped; Cap1 is applied
                    ' again at the end.
                    If .Item("51B").Capturado Then
                        PR = .Item("51B").Cap1
                    Else

                        ' Only the taxable part: Total minus the exempt amount in EX30.
                        AG = .Item("30").Total - .Item("EX30").Total

                        FA = AG / 365 * LaAlta

                        'Sueldo + Diasproyectados
                        AI = SD + FA

                        'Calculo del ISR con el sueldo
                        ImpCalcP86.CalculoReglamento113SinSubsEmp_(AI)

                        'Proporcional del ISR
                        IA = ImpCalcP86.ISPT - ImpCalc.ISPT

                        ' FA is 0 when AG is 0; the guard avoids a division by zero.
                        If FA <> 0 Then
                            [IS] = IA / FA
                            PR = AG * [IS]
                        Else
                            PR = 0
                        End If

                        ' A nonzero annual adjustment entered in 890Z or 590Z cancels the
                        ' concept-30 contribution.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then PR = 0
                    End If
                Else
                    PR = 0
                End If


                'Calculando la Aportación de ISR del Concepto DIAS PENDIENTES DE PAGO ( 21 )
                If .Item("21").Reglamento = 86 Then
                    'Dias Pendientes de Pago
                    AG = .Item("21").Total - .Item("EX21").Total

                    FA = AG / 365 * LaAlta

                    'Sueldo + Diasproyectados
                    AI = SD + FA

                    'Calculo del ISR con el sueldo
                    ImpCalcS86.CalculoReglamento113SinSubsEmp_(AI)

                    'Proporcional del ISR
                    IA = ImpCalcS86.ISPT - ImpCalc.ISPT

                    If FA <> 0 Then
                        [IS] = IA / FA
                        DP = AG * [IS]
                    Else
                        DP = 0
                    End If
                Else
                    DP = 0
                End If

                'Calculando la Aportación de ISR del Concepto 29
                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its full Total, with no exempt amount subtracted.
                    AG = .Item("29").Total

                    FA = AG / 365 * LaAlta

                    'Sueldo + Diasproyectados
                    AI = SD + FA

                    'Calculo del ISR con el sueldo
                    ImpCalcS86.CalculoReglamento113SinSubsEmp_(AI)

                    'Proporcional del ISR
                    IA = ImpCalcS86.ISPT - ImpCalc.ISPT

                    If FA <> 0 Then
                        [IS] = IA / FA
                        ID = AG * [IS]
                    Else
                        ID = 0
                    End If
                Else
                    ID = 0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = PR + DP + ID

                    ' A negative sum, possible when an exempt amount exceeds its Total, is clamped
                    ' to 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

                '...SI ES FINIQUITO EN ESPECIAL, EL ISR SERÁ CERO...
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then

                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A negative Cap1 becomes a positive Total in
    ''' 890Z (−1200 → 1200), and a positive one goes to 590Z. 51D is then cleared and marked not
    ''' captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim cp As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If cp.Capturado Then

                If cp.Cap1 <> 0 Then

                    If cp.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = cp.Cap1 * -1
                    ElseIf cp.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = cp.Cap1
                    End If

                End If


                ' The reset runs whenever 51D was captured, even when Cap1 was 0. Gravado is not
                ' reset here.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

End Class
