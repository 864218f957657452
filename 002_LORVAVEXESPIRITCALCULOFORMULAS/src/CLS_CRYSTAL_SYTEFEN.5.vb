' Computes a worker's payroll deductions for one period by reading and writing concept entries,
' keyed by code, in the mCONCEPTOS collection. The AcumuladoMensual values in mANUALES supply the
' amounts already recorded earlier in the month. Each routine writes its results into concept
' Totals, and a captured value (Capturado with Cap1) overrides the computed one. The tax routines
' look up bracket tables by a taxable base and split the net of tax minus credit into concept 51
' or 51A; d_51x_REGLAMENTO_86_ fills 51B, and d_51D_AjusteAnualIspt moves a captured 51D into 890Z
' or 590Z. Other routines fill 52 from dated rate rows, copy captured values for 51C, 51D and 53A,
' and mirror concept 42 into 54 and 54A. Every routine catches its own exceptions and shows them
' in a MessageBox, so writes made before a failure stay in place and the caller keeps running.
Imports Espirit
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements FORMULAS.I_FORMULARIO

#Region "T R A B A J A D O R E S  A C T I V O S - REAL  777777777777"

#Region "515. ISPT"


    ''' <summary>
    ''' Computes tax (IMP1) and credit (CRED) for the period, then writes their difference to 51 or
    ''' 51A. Off month end, the base is projected to a whole month; at month end, the base is the
    ''' actual month total and amounts already accumulated are subtracted. The function has no
    ''' return value, so it returns Nothing, and its results are the concept Totals it writes.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr = mTRABAJADOR
            Dim c = mCONCEPTOS
            Dim p = mPERIODO
            Dim m = mANUALES
            Dim Lin, Lsup, Cfija, Exed, Isr As Double
            Dim Isr_Mensual, Subsidio_Mensual As Double
            Dim Dias_Lab_Mes As Double = gPARAMS02.DiasProyecta
            Dim Gravable_Act As Double
            Dim Gravable_Anter As Double
            Dim Gravable_Integral As Double
            Dim Percepciones As Double

            ' These are the taxable days of this period net of absences. They are used as the
            ' multiplier at 69 and 81, and with the month's earlier days as the divisor at 50.
            Gravable_Act = c("DVIG").Total + c("SEPD").Total + c("DPEND").Total + c("DVAC").Total + c("DIASC").Total
            Gravable_Act -= c("DAUS").Total
            Gravable_Anter = m("DVIG").AcumuladoMensual + m("SEPD").AcumuladoMensual + m("DPEND").AcumuladoMensual + m("DVAC").AcumuladoMensual + m("DIASC").AcumuladoMensual
            Gravable_Anter -= m("DAUS").AcumuladoMensual
            Gravable_Integral = Gravable_Act + Gravable_Anter

            'CREDITO PARA EL SALARIO--------------------------------------------------------
            Dim Credito As Double
            ' Tax and credit are only computed when there is taxable income (PGR1 plus PSGR).
            ' Otherwise all three concepts are set to zero.
            If c("PGR1").Total + c("PSGR").Total > 0 Then

                Dim PGravable, SubsidioDevuelto, PGravadoSubsidio As Double
                If p.IsMesFin Then
                    ' VB's IIf evaluates both branches, so the division at 50 still runs when
                    ' Gravable_Act is 0. With Double operands a zero divisor gives Infinity or
                    ' NaN rather than an exception, and IIf then returns 0.
                    PGravable = IIf(Gravable_Act > 0, m("PGR1").AcumuladoMensual + c("PGR1").Total + m("PSGR").AcumuladoMensual + c("PSGR").Total, 0)
                Else
                    ' The month's taxable income to date is divided by the month's taxable days to
                    ' date and scaled to Dias_Lab_Mes. For example, 0 accumulated plus 5000 this
                    ' period over 15 days, with Dias_Lab_Mes 30, gives 5000 / 15 * 30 = 10000.
                    PGravable = IIf(Gravable_Act > 0, (m("PGR1").AcumuladoMensual + c("PGR1").Total + m("PSGR").AcumuladoMensual + c("PSGR").Total) / Gravable_Integral * Dias_Lab_Mes, 0)
                End If
                ' A captured PGR1 replaces both the projected base and the concept Total. This
                ' happens after the projection, so the captured amount is used as the monthly base
                ' as it stands.
                If c("PGR1").Capturado Then
                    c("PGR1").Total = c("PGR1").Cap1
                    PGravable = c("PGR1").Total
                End If

                Dim t113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGravable)
                Dim t114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGravable)
                Dim t115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGravable)

                Lin = t113.LimiteInferior
                Cfija = t113.CuotaFija
                Exed = t113.Excedente / 100
                ' Bracket formula: the excess over the lower limit times the percentage, plus the
                ' fixed fee. With PGravable 10000, Lin 8000, Excedente 10 and Cfija 500: (2000 *
                ' 0.10) + 500 = 700.
                Isr_Mensual = ((PGravable - Lin) * Exed) + Cfija

                ' At month end, the full monthly tax minus the tax already withheld this month is
                ' the remainder. Otherwise, the monthly tax is prorated to this period's days,
                ' e.g. 700 / 30 * 15 = 350.
                If p.IsMesFin Then
                    Isr_Mensual -= m("IMP1").AcumuladoMensual
                Else
                    Isr_Mensual = (Isr_Mensual / Dias_Lab_Mes) * Gravable_Act
                End If
                c("IMP1").Total = Isr_Mensual
                If c("IMP1").Capturado Then
                    c("IMP1").Total = c("IMP1").Cap1
                End If

                c("SUBS").Total = 0

                ' The credit is the fixed fee of the third table. At month end, the remaining
                ' credit is spread over p.Dias; otherwise the monthly credit is spread over
                ' Dias_Lab_Mes. Both are then multiplied by this period's days, e.g. (300 - 150) /
                ' 15 * 15 = 150.
                Credito = t115.CuotaFija
                If p.IsMesFin Then
                    Credito -= m("CRED").AcumuladoMensual
                    Credito = (Credito / p.Dias) * Gravable_Act
                Else
                    Credito = (Credito / Dias_Lab_Mes) * Gravable_Act
                End If
                c("CRED").Total = Credito
                If c("CRED").Capturado Then
                    c("CRED").Total = c("CRED").Cap1
                End If


            Else
                c("IMP1").Total = 0
                c("SUBS").Total = 0
                c("CRED").Total = 0

            End If
            Dim Resta_Impuesto As Double
            ' A positive net goes to 51 and a negative net to 51A. When the difference is exactly
            ' zero, neither concept is written, so both keep the Total they held on entry.
            Resta_Impuesto = c("IMP1").Total - c("CRED").Total
            If Resta_Impuesto > 0 Then
                c("51").Total = Resta_Impuesto
                c("51A").Total = 0
            ElseIf Resta_Impuesto < 0 Then
                c("51").Total = 0
                c("51A").Total = Resta_Impuesto
            End If

            'ISR A FAVOR **********************************************************************************************************************
            If p.IsMesFin And c("PERC").Total > 0 Then
                Dim NumDias As Integer = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
                Dim DiasTrab As Double = 0
                ' Days worked this month, current plus accumulated. Unlike Gravable_Act, DIASC is
                ' not counted, and incapacity days are subtracted as an absolute value whatever
                ' their sign.
                DiasTrab += c("DVIG").Total + c("SEPD").Total + c("DPEND").Total + c("DVAC").Total
                DiasTrab -= (c("DAUS").Total + IIf(c("DINCAP").Total < 0, c("DINCAP").Total * -1, c("DINCAP").Total))
                DiasTrab += m("DVIG").AcumuladoMensual + m("SEPD").AcumuladoMensual + m("DPEND").AcumuladoMensual + m("DVAC").AcumuladoMensual
                DiasTrab -= (m("DAUS").AcumuladoMensual + IIf(m("DINCAP").AcumuladoMensual < 0, m("DINCAP").AcumuladoMensual * -1, m("DINCAP").AcumuladoMensual))

                ' A negative tax becomes a positive refund in 800. 51A is then rebuilt from the
                ' credit prorated by calendar days worked, e.g. CRED 300, NumDias 30, DiasTrab 15
                ' gives -150.
                If tr.Aplica_Dev_ISR And c("IMP1").Total < 0 Then
                    c("800").Total = c("IMP1").Total * -1
                    c("51").Total = 0
                    c("51A").Total = ((c("CRED").Total / NumDias) * DiasTrab) * -1
                    If c("PERC").Total <= 0 Then
                        c("IMP1").Total = 0
                        c("CRED").Total = 0
                        c("800").Total = 0
                    End If

                ElseIf Not tr.Aplica_Dev_ISR And c("IMP1").Total < 0 Then
                    c("IMP1").Total = 0
                    c("CRED").Total = 0
                    c("51").Total = 0
                    c("51A").Total = 0
                End If
            End If


            ' Captured nets are applied last and win over every computed value. If both 51 and 51A
            ' are captured, the 51A block runs second, so 51 ends at 0 and 51A holds its capture.
            If c("51").Capturado Then
                c("51").Total = c("51").Cap1
                c("51A").Total = 0
            End If
            If c("51A").Capturado Then
                c("51").Total = 0
                c("51A").Total = c("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projection variant. The month's taxable income is estimated as this period's PGR1 times the
    ''' periods still left, plus what has accumulated. The tax and credit remaining for the month
    ''' are then spread evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr = mTRABAJADOR
            Dim c = mCONCEPTOS
            Dim p = mPERIODO
            Dim m = mANUALES
            Dim Lin, Lsup, Cfija, Exed, Isr As Double
            Dim Isr_Mensual, Subsidio_Mensual As Double
            Dim PGravable As Double
            ' Periods remaining, counting the current one, e.g. SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3. The floor of 1 keeps the divisions at 187 and 188 from
            ' dividing by zero.
            Dim Dias_Lab_Mes As Integer = p.SecuenciasMes - p.SecuenciaActual + 1
            If Dias_Lab_Mes <= 0 Then Dias_Lab_Mes = 1

            If c("PGR1").Capturado Then
                c("PGR1").Total = c("PGR1").Cap1
                PGravable = c("PGR1").Total
            Else
                ' For example, PGR1 1000 over 3 remaining periods plus 1500 accumulated gives a
                ' monthly base of 4500.
                PGravable = c("PGR1").Total * Dias_Lab_Mes + m("PGR1").AcumuladoMensual
            End If

            ' This is tested after the capture override, so a captured PGR1 of zero or less skips
            ' the computation and zeroes IMP1, CRED and SUBS.
            If c("PGR1").Total > 0 Then
                Dim TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGravable)
                Dim TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGravable)
                Dim TablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGravable)
                If c("IMP1").Capturado Then
                    c("IMP1").Total = c("IMP1").Cap1
                Else
                    Lin = TablaISR.LimiteInferior
                    Cfija = TablaISR.CuotaFija
                    Exed = TablaISR.Excedente / 100
                    Isr_Mensual = ((PGravable - Lin) * Exed) + Cfija
                    c("IMP1").Total = Isr_Mensual - m("IMP1").AcumuladoMensual
                End If
                If c("CRED").Capturado Then
                    c("CRED").Total = c("CRED").Cap1
                Else
                    Dim CREDITO = TablaCRED.CuotaFija
                    c("CRED").Total = CREDITO - m("CRED").AcumuladoMensual
                End If
                ' Captured IMP1 and CRED values are divided here as well, so a capture is treated
                ' as the month's remainder and spread across the remaining periods.
                c("IMP1").Total = c("IMP1").Total / Dias_Lab_Mes
                c("CRED").Total = c("CRED").Total / Dias_Lab_Mes

            Else
                c("IMP1").Total = 0
                c("CRED").Total = 0
                c("SUBS").Total = 0
            End If
            Dim Resta_Impuesto As Double
            Resta_Impuesto = c("IMP1").Total - c("CRED").Total
            If Resta_Impuesto > 0 Then
                c("51").Total = Resta_Impuesto
                c("51A").Total = 0
            ElseIf Resta_Impuesto < 0 Then
                c("51").Total = 0
                c("51A").Total = Resta_Impuesto
            End If
            If c("51").Capturado Then
                c("51").Total = c("51").Cap1
                c("51A").Total = 0
            End If
            If c("51A").Capturado Then
                c("51A").Total = c("51A").Cap1
                c("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates entirely to CalculaISRNominaIncisoCMixto, passing the operation code through. Only
    ''' the exception is handled here, and its message omits the worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla without the accumulations collection, showing any
    ''' exception in a MessageBox.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No computation: a captured amount becomes the Total, and the exempt and taxed parts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c = mCONCEPTOS
            If c("51C").Capturado Then c("51C").Total = c("51C").Cap1
            c("51C").Exento = 0
            c("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only pattern as 51C. If d_51D_AjusteAnualIspt runs first, it clears the
    ''' capture, and this function then finds nothing to copy.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c = mCONCEPTOS
            If c("51D").Capturado Then c("51D").Total = c("51D").Cap1
            c("51D").Exento = 0
            c("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax on annual amounts (concepts 30, 21 and 29) by the marginal-rate
    ''' method. The tax on a 30-day base plus the prorated amount, minus the tax on the base alone,
    ''' is divided by the prorated amount to get a rate. That rate is then applied to the whole
    ''' amount. The three results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t113X As New CLS_IMPUESTOS
        Dim t113086 As New CLS_IMPUESTOS
        Dim t113002 As New CLS_IMPUESTOS
        Try
            Dim c = mCONCEPTOS 'CONCEPTOS 51B
            'ENE-2013
            'REGLAMETO 86
            '**************** 30 --------------------------------------
            Dim Dias_Aguinaldo As Integer = 30

            Dim general, general86, Denom, Numer As Double
            Dim Dias_Lab_Mes As Double = mTRABAJADOR.SueldoDiario * Dias_Aguinaldo

            ' Tax on the base of daily salary times 30. The ISPT value of each CLS_IMPUESTOS
            ' object is read only after its CalculoReglamento113SinSubsEmp_ call.
            t113X.CalculoReglamento113SinSubsEmp_(Dias_Lab_Mes)

            Dim numer30 As Double

            If c("30").Reglamento = 86 Then
                If c("51B").Capturado Then
                    general86 = c("51B").Cap1
                Else
                    ' Example: Denom 5000 gives numer30 = 5000 / 365 * 30 ≈ 410.96. If the tax on
                    ' base + 410.96 exceeds the base tax by 41.10, the rate is 0.1 and general86 =
                    ' 5000 * 0.1 = 500.
                    Denom = (c("30").Total - c("EX30").Total)    '------------------------------------
                    numer30 = (Denom / 365) * Dias_Aguinaldo
                    general = Dias_Lab_Mes + numer30
                    t113086.CalculoReglamento113SinSubsEmp_(general)
                    Numer = t113086.ISPT - t113X.ISPT

                    ' A zero prorated amount would make the rate a division by zero, so the result
                    ' is forced to 0.
                    If Not numer30 = 0 Then
                        general86 = Numer / numer30
                        general86 = Denom * general86

                    Else
                        general86 = 0

                    End If
                    ' When 890Z or 590Z is captured and either one has a nonzero Cap1, only the
                    ' concept-30 part is dropped; the 21 and 29 parts are still added.
                    If (c("890Z").Capturado Or c("590Z").Capturado) And (Not c("890Z").Cap1 = 0 Or Not c("590Z").Cap1 = 0) Then
                        general86 = 0
                    End If
                End If
            Else
                general86 = 0
            End If


            Dim denom21, tmp3, general86_1, Numer21 As Double
            Dim tmp21 As Double
            If c("21").Reglamento = 86 Then
                Denom21 = (c("21").Total - c("EX21").Total)
                tmp3 = (Denom21 / 365) * Dias_Aguinaldo
                tmp21 = Dias_Lab_Mes + tmp3
                ' t113002 is reused for concept 29 at 326. Each calculation call comes before its
                ' own ISPT read, so the 21 result is taken before it is overwritten.
                t113002.CalculoReglamento113SinSubsEmp_(tmp21)
                Numer21 = t113002.ISPT - t113X.ISPT

                If Not tmp3 = 0 Then
                    general86_1 = Numer21 / tmp3
                    general86_1 = Denom21 * general86_1

                Else
                    general86_1 = 0

                End If
            Else
                general86_1 = 0
            End If

            Dim denom29 As Double
            Dim general86_2, Numer29, tmp5, tmp4 As Double
            If c("29").Reglamento = 86 Then
                ' Unlike 30 and 21, concept 29 has no exempt amount subtracted, so its whole Total
                ' is prorated.
                denom29 = c("29").Total
                tmp5 = (denom29 / 365) * Dias_Aguinaldo
                tmp4 = Dias_Lab_Mes + tmp5
                t113002.CalculoReglamento113SinSubsEmp_(tmp4)
                Numer29 = t113002.ISPT - t113X.ISPT
                If Not tmp5 = 0 Then
                    general86_2 = Numer29 / tmp5
                    general86_2 = denom29 * general86_2
                Else
                    general86_2 = 0
                End If
            Else
                general86_2 = 0
            End If

            If c("51B").Capturado Then
                c("51B").Total = c("51B").Cap1
            Else
                ' The sum is floored at zero.
                c("51B").Total = general86 + general86_1 + general86_2
                If c("51B").Total < 0 Then c("51B").Total = 0
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, the regular withholding concepts
            ' are cleared, leaving 51B as the only tax result of this function.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                c("51A").Total = 0 : c("51").Total = 0
                c("IMP1").Total = 0 : c("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts a captured 51D amount into 890Z (negative capture, stored as a positive amount) or
    ''' 590Z (positive capture). It then wipes every captured field of 51D and clears its flag, so
    ''' later formulas see 51D as uncaptured and zero.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c = mCONCEPTOS("51D")
            If c.Capturado Then

                If c.Cap1 <> 0 Then
                    If c.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = c.Cap1 * -1
                    ElseIf c.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = c.Cap1
                    End If
                End If
                mCONCEPTOS("51D").Cap1 = 0 : mCONCEPTOS("51D").Cap2 = 0 : mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0 : mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region

#Region "52. IMSS"
    ''' <summary>
    ''' Computes concept 52 as the sum of five parts. Each part is a daily base times a percentage
    ''' times a count of days, with the rates taken from the latest dated row of
    ''' MOD_TABLAS.dbPORCIMSS. 52A gets the two parts that are capped by a multiple of the daily
    ''' reference.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim c As CLS_CONCEPTO
            ' The daily reference is the UMA value when concept 52 has AplicaUma "SI", otherwise
            ' the minimum wage from gPARAMS02.
            Dim Salario_Minimo As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Prevencion_Social As Double
            Dim c13, imp13, imp3, tmp48 As Double
            Dim Tope_3_Salario_Minimo As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Suma1 As Double
            Dim PCESA As Double
            Dim PCRPS As Double
            Dim PCRPT As Double
            Dim PIVT As Double
            Dim PCVT As Double
            Dim PCVST As Integer
            Dim PIVST As Integer

            ' Calendar days in the month of the period's start date; the extra-day rule at 408
            ' applies only to 31-day months.
            Dim TM_Diario_SM As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAus As Integer = mANUALES("DAUS").AcumuladoMensual
            DiasAus -= (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            Dim DiasTolerancia As Integer
            If Not DiasTolerancia < 7 Then DiasAus -= 7 Else DiasAus = 0
            Dim DiasAusT As Integer = mCONCEPTOS("DAUS").Total
            DiasAusT -= (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dim DiasAusTM As Integer = DiasAus + DiasAusT
            DiasAusTM = IIf(DiasAusTM < 0, 0, DiasAusTM)

            Dim factor_imss_31 As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total
            Dim conc_Confianza As Integer = 0

            ' One extra day is added in a 31-day month at month end for Q or M period categories,
            ' workers with CategoriaFactor "C", PagoConfianza enabled and operation "N".
            If TM_Diario_SM = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                conc_Confianza = 1
            End If

            c = mCONCEPTOS("52")


            factor_imss_31 = factor_imss_31 + conc_Confianza

            ' Day counts net of DINCAP, DIASM and DIAST. The 16 and 58 counts also subtract this
            ' period's absences, and every count is floored at zero by the lines that follow.
            Dim DiasIMSS As Integer = factor_imss_31 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dim DiasIMSSConst As Integer = factor_imss_31 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dim DiasIMSS3 As Integer = factor_imss_31 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dim DiasIMSS16 As Integer = factor_imss_31 - DiasAusT - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dim DiasIMSS58 As Integer = factor_imss_31 - DiasAusT - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            DiasIMSS = IIf(DiasIMSS < 0, 0, DiasIMSS)
            DiasIMSSConst = IIf(DiasIMSSConst < 0, 0, DiasIMSSConst)
            DiasIMSS3 = IIf(DiasIMSS3 < 0, 0, DiasIMSS3)
            DiasIMSS16 = IIf(DiasIMSS16 < 0, 0, DiasIMSS16)
            DiasIMSS58 = IIf(DiasIMSS58 < 0, 0, DiasIMSS58)

            ' With a capture, the first nonzero of Cap1, Cap2 and Cap3 becomes the Total. Only
            ' Cap1 is also added to DNOM, and 52A is not written on this path.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                    mCONCEPTOS("DNOM").Total += c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If

            Else
                If (mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                Else
                    c13 = (((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365))  'Añadiendo el aguinaldo proviene de la eliminacion de los anuales
                    'ENE-2013
                    imp3 = ((mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / (factor_imss_31))
                    Dim sbd As Double = mTRABAJADOR.SueldoIntegrado

                    ' Rows dated up to now are sorted newest first, so vrs(0) holds the rates in
                    ' force. With no row, every rate stays 0 and every part comes out 0.
                    Dim vrs = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If vrs.Length > 0 Then
                        Dim dr = vrs(0)
                        PCESA = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        PCRPS = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        PCRPT = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        PIVT = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        PCVT = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        PCVST = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        PIVST = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If

                    ' Only the integrated salary above three times the reference is charged. For
                    ' example, (500 - 300) * 0.011 * 15 = 33, and a salary under three times the
                    ' reference gives 0.
                    Dim tot1 = (sbd - Salario_Minimo * 3) * (PCESA / 100) * DiasIMSS
                    If tot1 < 0 Then tot1 = 0


                    Dim tot2 = sbd * (PCRPS / 100) * DiasIMSSConst
                    Dim tot3 = sbd * (PCRPT / 100) * DiasIMSS3
                    Dim tot4 As Double
                    If mTRABAJADOR.SueldoIntegrado >= (PIVST * Salario_Minimo) Then
                        tot4 = Salario_Minimo * PIVST * (PIVT / 100) * DiasIMSS16
                    Else
                        tot4 = (mTRABAJADOR.SueldoIntegrado * (PIVT / 100) * DiasIMSS16)
                    End If

                    '11042014
                    'si es tiket muestra la de vejez
                    Dim tot5 As Double
                    If mTRABAJADOR.SueldoIntegrado >= (PCVST * Salario_Minimo) Then
                        tot5 = Salario_Minimo * PCVST * (PCVT / 100) * DiasIMSS58
                    Else
                        tot5 = (mTRABAJADOR.SueldoIntegrado * (PCVT / 100) * DiasIMSS58)
                    End If


                    If tot1 < 0 Then tot1 = 0
                    ' 52A receives only the capped parts 4 and 5, and is written only on this
                    ' path.
                    mCONCEPTOS("52").Total = tot1 + tot2 + tot3 + tot4 + tot5
                    mCONCEPTOS("52A").Total = tot4 + tot5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "53A. CUOTA SIND EXTRAORD"

    ''' <summary>
    ''' Capture-only concept: a captured amount becomes the Total, and the exempt and taxed parts
    ''' are always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c = mCONCEPTOS
            If c("53A").Capturado Then c("53A").Total = c("53A").Cap1
            c("53A").Exento = 0
            c("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "54. FONDO DE AHORRO"

    ''' <summary>
    ''' Fills 54 and 54A with the same amount: the captured Cap1 if present, otherwise concept 42's
    ''' Total. Balances are copied from mSALDOS only when not captured and only for codes that exist
    ''' there.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS
            Dim p = mPERIODO

            If c("54").Capturado Then
                c("54").Total = c("54").Cap1
                c("54A").Total = c("54").Cap1
            Else
                If c("54").Capturado Then
                    c("54").Total = c("54").Cap1
                    c("54A").Total = c("54").Cap1
                Else
                    c("54").Total = c("42").Total
                    c("54A").Total = c("42").Total
                    If mSALDOS("54") IsNot Nothing Then c("54").Saldo = mSALDOS("54").Saldo
                    If mSALDOS("54A") IsNot Nothing Then c("54A").Saldo = mSALDOS("54A").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
