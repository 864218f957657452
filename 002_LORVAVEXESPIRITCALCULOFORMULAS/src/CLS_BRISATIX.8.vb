' Payroll concept formulas that read and write entries of a concept collection keyed by code
' strings, using each entry's Total, Cap1 to Cap3, Capturado, Exento and Gravado, plus
' month-to-date AcumuladoMensual values from a second collection. Simple adjustment methods copy a
' captured amount into their concept and sometimes push it into an aggregate such as PGR1 or NOGR.
' The ISPT methods read PGR1 and the day-count concepts, so those need their totals first. They
' build a taxable base, look up bracket rows through CLS_TABLAS_IMPUESTOS, compute tax (IMP1) and
' credit (CRED), and split the net into 51 when positive or 51A when negative, with captured
' values overriding the result. Each method catches its own exceptions and shows them in a message
' box, so totals written before the failure stay as they are.
Imports System.Windows.Forms
Imports [Shared] = LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MODELO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MODELO.CONSULTAS
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MODELO.FUNCIONES

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 50B from its captured amount, adds it to the PGR1 aggregate, and marks all of it as
    ''' taxable.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When Capturado is false, 50B keeps whatever Total it already had, and that value
                ' is what flows into PGR1.
                If .Item("50B").Capturado Then .Item("50B").Total = .Item("50B").Cap1

                ' Adds rather than assigns, so PGR1 keeps the contributions other concepts already
                ' made and gains 50B's total each time this runs.
                .Item("PGR1").Total += .Item("50B").Total

                ' Exento is forced to zero, so Gravado always equals the full Total.
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 56B from its captured amount and mirrors it into NOGR, with no taxable or exempt part.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1

                ' Assigns rather than adds, so any earlier value in NOGR is replaced by 56B's
                ' total.
                .Item("NOGR").Total = .Item("56B").Total

                ' Both Exento and Gravado are zeroed, so 56B adds nothing to either side of the
                ' tax base.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The only effect is the captured override; without a capture, 890Z's Total is left untouched.
    ''' The inner With makes .Item resolve against the concept collection, not the worker.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the 890Z method: a captured 590Z replaces its Total, otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B as the tax that concepts 31 and 31A add on top of a monthly salary base, for
    ''' those whose Reglamento is 86. For each, the annual amount is scaled to one month
    ''' (÷365×30.4), the ISPT on salary plus that share is compared with the ISPT on salary alone,
    ''' and the difference ÷ monthly share gives an effective rate that is then applied to the whole
    ''' amount. A captured 51B skips all of this.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iSR_SUELDO As New CLS_IMPUESTOS
        Dim iSR_PTU As New CLS_IMPUESTOS
        Dim iSR_QNA As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                ' Uses the calendar length of the period's start month, so a period beginning in
                ' February gives 28 or 29 and one in April gives 30.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim base_diario As Double
                Dim pago_inv As Double
                Dim base_inv As Double
                Dim iSR_PTU_Inv As Double
                Dim PtuIsr_Mensual As Double
                Dim ta As Double
                Dim tb As Double
                Dim tnum As Double
                Dim tc As Double
                Dim PtuIsr_Total As Double

                ' Holds the monthly salary base: daily salary times the days of the start month,
                ' e.g. 300 × 30 = 9000.
                base_diario = mTRABAJADOR.SueldoDiario * DiasMes
                PtuIsr_Mensual = 0
                ' The salary-only ISPT is computed once and reused as the subtrahend for both 31
                ' and 31A.
                iSR_SUELDO.CalculoReglamento113SinSubsEmp_(base_diario)

                ' A captured 51B takes Cap1 directly and none of the 31/31A contributions are
                ' computed.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1

                Else
                    If .Item("31").Reglamento = 86 Then

                        ' For 31 only the part above EX31's total is taxed. Example: ta = 36500
                        ' gives pago_inv = 36500/365×30.4 = 3040 and base_inv = 12040; if the two
                        ' ISPT values differ by 608, tnum = 0.2 and 51B gains 36500 × 0.2 = 7300.
                        ta = .Item("31").Total - .Item("EX31").Total
                        pago_inv = ta / 365 * 30.4
                        base_inv = base_diario + pago_inv
                        iSR_PTU.CalculoReglamento113SinSubsEmp_(base_inv)
                        iSR_PTU_Inv = iSR_PTU.ISPT - iSR_SUELDO.ISPT
                        ' Guards the rate division: when ta is zero, pago_inv is zero and the
                        ' concept contributes nothing.
                        If pago_inv <> 0 Then
                            tnum = iSR_PTU_Inv / pago_inv
                            PtuIsr_Mensual = PtuIsr_Mensual + (ta * tnum)
                        Else
                            PtuIsr_Mensual = PtuIsr_Mensual + 0
                        End If
                    Else
                        PtuIsr_Mensual = PtuIsr_Mensual + 0
                    End If

                    ' Same computation for 31A, but on its full Total with no exempt deduction;
                    ' iSR_PTU is reused, so its result is overwritten here.
                    If .Item("31A").Reglamento = 86 Then

                        ta = .Item("31A").Total
                        pago_inv = ta / 365 * 30.4
                        base_inv = base_diario + pago_inv
                        iSR_PTU.CalculoReglamento113SinSubsEmp_(base_inv)
                        iSR_PTU_Inv = iSR_PTU.ISPT - iSR_SUELDO.ISPT
                        If pago_inv <> 0 Then
                            tnum = iSR_PTU_Inv / pago_inv
                            PtuIsr_Mensual = PtuIsr_Mensual + (ta * tnum)
                        Else
                            PtuIsr_Mensual = PtuIsr_Mensual + 0
                        End If
                    Else
                        PtuIsr_Mensual = PtuIsr_Mensual + 0
                    End If
                    ' When neither 31 nor 31A has Reglamento 86, this writes 0 into 51B.
                    .Item("51B").Total = PtuIsr_Mensual
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole table-based ISR calculation to the shared module function, only adding
    ''' the message-box error handling.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's ISPT from a base that is either the month-to-date total (at month end
    ''' or once the month's day limit is passed) or the current period's earnings projected to
    ''' DiasProyecta days. Tax and credit come from bracket tables. In the accumulated case the
    ''' amounts already recorded this month are subtracted; in the projected case they are prorated
    ''' back to the days worked. The net goes to 51 or 51A, month-end refunds are handled, and
    ''' captured values override the outcome.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The mt_ locals simply alias the parameters; the worker reference is also read by the
        ' Catch handler to label the message.
        Dim mt_TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim mt_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mt_PERIODO As CLS_PERIODO
        Dim mt_ANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            mt_TRABAJADOR = mTRABAJADOR
            mt_CONCEPTOS = mCONCEPTOS
            mt_PERIODO = mPERIODO
            mt_ANUALES = mANUALES

            Dim TablaImpuesto As System.Data.DataTable
            Dim tablaSubsidio As System.Data.DataTable
            Dim limiteInferior, cuotaFija, excedente, subsidioTotal, creditoTotal, impuestoTotal, limiteSuperior, calculoSubsidio, calculoIsr, isrSaldoporPagar, isrDevolver As Double
            Dim ISR_SALDO_A_FAVOR_MESES_ANTERIORES, AJUSTE_ISR_CANTIDAD_PAGADA As Double
            Dim subsidioTotalSinEmp, creditoTotalSinemp As Double
            Dim PiDiaria As Double
            Dim BaseEventual As Double
            Dim DiasTrabajados As Double
            Dim DiasbaseFijo As Double
            Dim Factor As Double
            Dim DiasMesCal, DiasMes, DiasMaximo As Integer
            'VARIABLES PARA CREDITO AL SALARIO
            Dim creditoTotal0159, diasMes0159, Operacion0159, TotalDias0159 As Double
            'VARIABLES PARA EL REEMPLAZO 
            Dim limiteInferior113, cuotaFija113, excedente113 As Double
            Dim limiteInferior114, cuotaFija114, excedente114 As Double
            Dim subsidio114 As Double
            Dim impuesto115, cuotaFija115 As Double
            ''------------------------------------------------
            '------------------------ISPT---------------------
            ''------------------------------------------------

            Dim DIASPERIODO As Double = gPARAMS02.DiasProyecta


            DiasMes = mt_PERIODO.Dias
            ' Day ceiling for the month: 7 per sequence when Categoria starts with "S", otherwise
            ' 15, e.g. 4 weekly sequences give 28 and 2 other sequences give 30.
            DiasMaximo = IIf(Mid(mt_PERIODO.Categoria, 1, 1) = "S", 7 * mt_PERIODO.SecuenciasMes, 15 * mt_PERIODO.SecuenciasMes)
            If Mid(mt_PERIODO.Categoria, 1, 1) = "S" Then
                DiasMes = DiasMes + 1
            End If

            ' Days in the current period: seven day concepts summed, minus absences (DAUS) and
            ' incapacity (DINCAP).
            DiasTrabajados = mt_CONCEPTOS.Item("DVIG").Total + mt_CONCEPTOS.Item("DPEND").Total + mt_CONCEPTOS.Item("DVAC").Total + mt_CONCEPTOS.Item("DIASC").Total + mt_CONCEPTOS.Item("SEPD").Total + mt_CONCEPTOS.Item("DFXV").Total + mt_CONCEPTOS.Item("DIASX").Total
            DiasTrabajados = DiasTrabajados - mt_CONCEPTOS.Item("DAUS").Total
            DiasTrabajados = DiasTrabajados - mt_CONCEPTOS.Item("DINCAP").Total

            ' Same day count taken from the month-to-date accumulations, i.e. days already
            ' processed earlier in this month.
            DiasbaseFijo = mt_ANUALES.Item("DVIG").AcumuladoMensual + mt_ANUALES.Item("DPEND").AcumuladoMensual + mt_ANUALES.Item("DVAC").AcumuladoMensual + mt_ANUALES.Item("DIASC").AcumuladoMensual + mt_ANUALES.Item("SEPD").AcumuladoMensual + mt_ANUALES.Item("DFXV").AcumuladoMensual + mt_ANUALES.Item("DIASX").AcumuladoMensual
            DiasbaseFijo = DiasbaseFijo - mt_ANUALES.Item("DAUS").AcumuladoMensual
            DiasbaseFijo = DiasbaseFijo - mt_ANUALES.Item("DINCAP").AcumuladoMensual

            Factor = DiasTrabajados + DiasbaseFijo

            If Factor > DiasMaximo Then Factor = DiasMaximo

            ' Outputs are cleared first, so when the net below is exactly zero both 51 and 51A
            ' stay 0 rather than keeping stale values.
            mt_CONCEPTOS.Item("IMP1").Total = 0
            mt_CONCEPTOS.Item("SUBS").Total = 0
            mt_CONCEPTOS.Item("CRED").Total = 0
            mt_CONCEPTOS.Item("51").Total = 0
            mt_CONCEPTOS.Item("51A").Total = 0

            ' Tax is only computed with positive PGR1 and at least one worked day; otherwise IMP1,
            ' SUBS and CRED end at zero.
            If mt_CONCEPTOS.Item("PGR1").Total > 0 And DiasTrabajados > 0 Then

                ' Three base modes. At month end and past the day ceiling the base is the
                ' month-to-date PGR1+PSGR plus the current period. Otherwise the current PGR1+PSGR
                ' is projected: e.g. 3500 over 7 days with DiasProyecta 30 gives 3500/7×30 =
                ' 15000.
                If mt_PERIODO.IsMesFin Then
                    BaseEventual = IIf(DiasTrabajados > 0, mt_ANUALES.Item("PGR1").AcumuladoMensual + mt_CONCEPTOS.Item("PGR1").Total + mt_CONCEPTOS.Item("PSGR").Total + mt_ANUALES.Item("PSGR").AcumuladoMensual, 0)
                Else
                    If DiasTrabajados + DiasbaseFijo > DiasMaximo Then
                        BaseEventual = mt_CONCEPTOS.Item("PGR1").Total + mt_ANUALES.Item("PGR1").AcumuladoMensual + mt_CONCEPTOS.Item("PSGR").Total + mt_ANUALES.Item("PSGR").AcumuladoMensual
                    Else
                        BaseEventual = IIf(DiasTrabajados > 0, ((mt_CONCEPTOS.Item("PGR1").Total + mt_CONCEPTOS.Item("PSGR").Total) / DiasTrabajados) * DIASPERIODO, 0)
                    End If

                End If

                ' The first nonzero of Cap1, Cap2, Cap3 replaces both PGR1's total and the base,
                ' whatever mode was chosen above; these are read without checking Capturado.
                If mt_CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap1
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
                ElseIf mt_CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap2
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
                ElseIf mt_CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap3
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
                End If

                ' Each lookup returns the bracket row for the base; only the 113 row (tax) and the
                ' 115 row (credit) are used afterwards.
                Dim impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseEventual)
                Dim limite As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseEventual)
                Dim cuota As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseEventual)


                limiteInferior = impuestos.LimiteInferior
                cuotaFija = impuestos.CuotaFija
                excedente = (impuestos.Excedente / 100)
                ' Bracket formula: (base − lower limit) × excess rate + fixed quota. Example: base
                ' 15000, limit 10000, Excedente 20, quota 800 gives 5000 × 0.20 + 800 = 1800.
                impuestoTotal = ((BaseEventual - limiteInferior) * excedente) + cuotaFija

                limiteInferior113 = impuestoTotal
                ' In accumulated mode the IMP1 already recorded this month is subtracted, so only
                ' the difference is charged now; in projected mode the monthly tax is prorated,
                ' e.g. 1800/30 × 7 = 420.
                If mt_PERIODO.IsMesFin Then
                    impuestoTotal = impuestoTotal - mt_ANUALES.Item("IMP1").AcumuladoMensual
                Else
                    If DiasTrabajados + DiasbaseFijo > DiasMaximo Then
                        impuestoTotal = impuestoTotal - mt_ANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        impuestoTotal = impuestoTotal / DIASPERIODO * DiasTrabajados
                    End If

                End If

                mt_CONCEPTOS.Item("IMP1").Total = impuestoTotal
                ' A captured IMP1 is applied after the proration, so Cap1 is taken as the final
                ' period amount.
                If mt_CONCEPTOS.Item("IMP1").Capturado = True Then mt_CONCEPTOS.Item("IMP1").Total = mt_CONCEPTOS.Item("IMP1").Cap1


                mt_CONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the fixed quota of the 115 bracket row, reduced or prorated
                ' exactly like the tax above.
                creditoTotal = cuota.CuotaFija

                cuotaFija113 = creditoTotal
                If mt_PERIODO.IsMesFin Then
                    creditoTotal = creditoTotal - mt_ANUALES.Item("CRED").AcumuladoMensual
                Else
                    If DiasTrabajados + DiasbaseFijo > DiasMaximo Then
                        creditoTotal = creditoTotal - mt_ANUALES.Item("CRED").AcumuladoMensual
                    Else
                        creditoTotal = creditoTotal / DIASPERIODO * DiasTrabajados
                    End If

                End If

                mt_CONCEPTOS.Item("CRED").Total = creditoTotal
                If mt_CONCEPTOS.Item("CRED").Capturado = True Then mt_CONCEPTOS.Item("CRED").Total = mt_CONCEPTOS.Item("CRED").Cap1

            Else
                mt_CONCEPTOS.Item("IMP1").Total = 0
                mt_CONCEPTOS.Item("SUBS").Total = 0
                mt_CONCEPTOS.Item("CRED").Total = 0
            End If

            ' Positive net is tax to withhold in 51; a negative net is kept negative in 51A; zero
            ' leaves both at the cleared values.
            isrSaldoporPagar = mt_CONCEPTOS.Item("IMP1").Total - mt_CONCEPTOS.Item("CRED").Total

            If isrSaldoporPagar > 0 Then
                mt_CONCEPTOS.Item("51").Total = isrSaldoporPagar
                mt_CONCEPTOS.Item("51A").Total = 0
            ElseIf isrSaldoporPagar < 0 Then
                mt_CONCEPTOS.Item("51").Total = 0
                mt_CONCEPTOS.Item("51A").Total = isrSaldoporPagar
            End If

            'Si es mensual el pago de renta y se aplica la devolución  
            If mt_PERIODO.IsMesFin = True And mt_CONCEPTOS.Item("PERC").Total > 0 Then

                ' Month-end refund handling, only when there are perceptions (PERC > 0). The
                ' calendar length of the start month is the divisor, and DINCAP is taken as an
                ' absolute value so incapacity lowers the day count whichever sign it was stored
                ' with.
                Dim DiasPagados As Integer = Date.DaysInMonth(Year(mt_PERIODO.FechaInicial), Month(mt_PERIODO.FechaInicial))
                Dim DiasTrabajados2 As Double = 0

                DiasTrabajados2 += mt_CONCEPTOS.Item("DVIG").Total + mt_CONCEPTOS.Item("SEPD").Total + mt_CONCEPTOS.Item("DPEND").Total + mt_CONCEPTOS.Item("DVAC").Total
                DiasTrabajados2 = DiasTrabajados2 - (mt_CONCEPTOS.Item("DAUS").Total + IIf(mt_CONCEPTOS.Item("DINCAP").Total < 0, mt_CONCEPTOS.Item("DINCAP").Total * -1, mt_CONCEPTOS.Item("DINCAP").Total))
                DiasTrabajados2 = DiasTrabajados2 + mt_ANUALES.Item("DVIG").AcumuladoMensual + mt_ANUALES.Item("SEPD").AcumuladoMensual + mt_ANUALES.Item("DPEND").AcumuladoMensual + mt_ANUALES.Item("DVAC").AcumuladoMensual
                DiasTrabajados2 = DiasTrabajados2 - (mt_ANUALES.Item("DAUS").AcumuladoMensual + IIf(mt_ANUALES.Item("DINCAP").AcumuladoMensual < 0, mt_ANUALES.Item("DINCAP").AcumuladoMensual * -1, mt_ANUALES.Item("DINCAP").AcumuladoMensual))

                ' When month-to-date tax is negative and the worker allows ISR refunds, the
                ' negated IMP1 goes to 800 as a positive amount, 51 is cleared, and 51A becomes
                ' the credit prorated over calendar days and negated, e.g. CRED 400 over 30 days
                ' with 15 worked gives −200.
                If mTRABAJADOR.Aplica_Dev_ISR = True And mt_CONCEPTOS.Item("IMP1").Total < 0 Then

                    mt_CONCEPTOS.Item("800").Total = mt_CONCEPTOS.Item("IMP1").Total * -1
                    mt_CONCEPTOS.Item("51").Total = 0
                    mt_CONCEPTOS.Item("51A").Total = (mt_CONCEPTOS.Item("CRED").Total / DiasPagados) * DiasTrabajados2 * -1

                    If mt_CONCEPTOS.Item("PERC").Total <= 0 Then
                        mt_CONCEPTOS.Item("IMP1").Total = 0
                        mt_CONCEPTOS.Item("CRED").Total = 0
                        mt_CONCEPTOS.Item("800").Total = 0
                    End If

                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And mt_CONCEPTOS.Item("IMP1").Total < 0 Then

                    ' Without refund permission, a negative month tax wipes IMP1, CRED, 51 and 51A
                    ' for the period.
                    mt_CONCEPTOS.Item("IMP1").Total = 0
                    mt_CONCEPTOS.Item("CRED").Total = 0
                    mt_CONCEPTOS.Item("51").Total = 0
                    mt_CONCEPTOS.Item("51A").Total = 0

                End If

            End If


            ' A captured 51 clears 51A, then takes the first nonzero Cap; if all three are zero,
            ' 51 keeps its computed value while 51A is still zeroed.
            If mt_CONCEPTOS.Item("51").Capturado = True Then
                mt_CONCEPTOS.Item("51A").Total = 0
                If mt_CONCEPTOS.Item("51").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap1
                ElseIf mt_CONCEPTOS.Item("51").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap2
                ElseIf mt_CONCEPTOS.Item("51").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap3
                End If
            End If

            ' Runs after the 51 override, so when both are captured 51A wins and 51 ends at zero.
            If mt_CONCEPTOS.Item("51A").Capturado = True Then
                mt_CONCEPTOS.Item("51").Total = 0
                If mt_CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap1
                ElseIf mt_CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap2
                ElseIf mt_CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap3
                End If

            End If

        Catch ex As Exception
            ' The message includes the worker's key to identify which employee failed.
            MessageBox.Show("d_51_ISR_ (" & mt_TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Projects the month's taxable income as the current PGR1, plus the month-to-date PGR1, plus
    ''' daily salary for the periods still to come, then charges the bracket tax and credit minus
    ''' what the month has already recorded. Day counters are Integer, so Double totals assigned to
    ''' them are rounded by VB's implicit conversion.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mt_TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim mt_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mt_PERIODO As CLS_PERIODO
        Dim mt_ANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            mt_TRABAJADOR = mTRABAJADOR
            mt_CONCEPTOS = mCONCEPTOS
            mt_PERIODO = mPERIODO
            mt_ANUALES = mANUALES

            Dim TablaImpuesto As System.Data.DataTable
            Dim tablaSubsidio As System.Data.DataTable
            Dim limiteInferior, cuotaFija, excedente, subsidioTotal, creditoTotal, impuestoTotal, limiteSuperior, calculoSubsidio, calculoIsr, isrSaldoporPagar As Double
            Dim ISR_SALDO_A_FAVOR_MESES_ANTERIORES, AJUSTE_ISR_CANTIDAD_PAGADA As Double
            Dim subsidioTotalSinEmp, creditoTotalSinemp As Double
            Dim Factor, DiasMaximo, DiasMes, DiasTra, DiasAjust As Integer
            Dim DiasTrabajados, DiasRestantes, DiasPagados As Integer
            Dim BaseEventual As Double
            'Llamdo a las tablas original
            Dim ImpuestoSegunTabla As CLS_TABLAS_IMPUESTOS = Nothing
            Dim LimiteSegunTabla As CLS_TABLAS_IMPUESTOS = Nothing
            Dim CreditoSegunTabla As CLS_TABLAS_IMPUESTOS = Nothing

            ''------------------------------------------------
            '------------------------ISPT---------------------
            ''------------------------------------------------

            DiasRestantes = mt_PERIODO.SecuenciasMes - mt_PERIODO.SecuenciaActual + 1
            ' Worked days here count only DVIG, SEPD and DVAC; DiasPagados adds the month-to-date
            ' accumulations of the same three.
            DiasTrabajados = mt_CONCEPTOS.Item("DVIG").Total + mt_CONCEPTOS.Item("SEPD").Total + mt_CONCEPTOS.Item("DVAC").Total
            DiasPagados = DiasTrabajados + mt_ANUALES.Item("DVIG").AcumuladoMensual + mt_ANUALES.Item("SEPD").AcumuladoMensual + mt_ANUALES.Item("DVAC").AcumuladoMensual


            ' Keeps at least one sequence so the projection never multiplies by zero or a negative
            ' count.
            If DiasRestantes <= 0 Then DiasRestantes = 1       'Cuando el Desarrollo este configurado la secuencia actual en forma incremetal se debe de comentar esta instruccion

            If mt_PERIODO.TipoNomina.ToString.Trim <> "6" Then
                DiasAjust = IIf(mt_PERIODO.Categoria = "SEMANAL", 7, 15)
            Else
                DiasAjust = DiasTrabajados
            End If

            ' Remaining sequences include the current one, so one DiasAjust is removed to project
            ' only the later periods: with SecuenciasMes 4, SecuenciaActual 2 and weekly,
            ' (4−2+1)×7−7 = 14. At month end nothing is projected.
            DiasMaximo = IIf(mt_PERIODO.IsMesFin, 0, DiasRestantes * DiasAjust)
            ''Restar 1 semana si es diferente de mes fin, para tomar en cuenta solo 14 dias
            If Not DiasMaximo <= 0 Then DiasMaximo = DiasMaximo - DiasAjust

            ' Nominal days in the month (sequences × 7 or 15), used only as the month-end
            ' proration divisor; Categoria must equal "SEMANAL" exactly to get 7.
            DiasMes = mt_PERIODO.SecuenciasMes * IIf(mt_PERIODO.Categoria = "SEMANAL", 7, 15)
            '----------------------------------------------------------------------
            '2009/03/26. CALCULO PROYESCTADO DEL IMPUESTO SOBRE LA RENTA
            '----------------------------------------------------------------------

            If mt_CONCEPTOS.Item("PGR1").Capturado = True Then
                ' A captured PGR1 replaces the base outright, with no accumulation or projected
                ' salary; only Cap1 is used here.
                mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap1
                BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
            Else
                ' Example: PGR1 3000, month-to-date 3000, SueldoDiario 200 and DiasMaximo 14 give
                ' 3000 + 3000 + 2800 = 8800.
                BaseEventual = mt_CONCEPTOS.Item("PGR1").Total + mt_ANUALES.Item("PGR1").AcumuladoMensual + (mt_TRABAJADOR.SueldoDiario * DiasMaximo)
            End If

            ' Unlike d_51_ISPT_, the gate is only a positive current PGR1, with no worked-day
            ' check.
            If mt_CONCEPTOS.Item("PGR1").Total > 0 Then

                ImpuestoSegunTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseEventual)
                LimiteSegunTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseEventual)
                CreditoSegunTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseEventual)

                If mt_CONCEPTOS.Item("IMP1").Capturado Then
                    mt_CONCEPTOS.Item("IMP1").Total = mt_CONCEPTOS.Item("IMP1").Cap1
                Else
                    'Impuesto Proyectado
                    limiteInferior = ImpuestoSegunTabla.LimiteInferior
                    cuotaFija = ImpuestoSegunTabla.CuotaFija
                    excedente = (ImpuestoSegunTabla.Excedente / 100)
                    impuestoTotal = ((BaseEventual - limiteInferior) * excedente) + cuotaFija
                    ' Each period is charged the projected month tax minus the IMP1 already
                    ' recorded this month, so the total charged over the month tracks the table
                    ' tax on the projected base.
                    mt_CONCEPTOS.Item("IMP1").Total = impuestoTotal - mt_ANUALES.Item("IMP1").AcumuladoMensual
                End If


                If mt_CONCEPTOS.Item("CRED").Capturado Then
                    mt_CONCEPTOS.Item("CRED").Total = mt_CONCEPTOS.Item("CRED").Cap1
                Else
                    creditoTotal = CreditoSegunTabla.CuotaFija
                    ' Credit follows the same pattern: table quota minus month-to-date CRED,
                    ' unless captured.
                    mt_CONCEPTOS.Item("CRED").Total = creditoTotal - mt_ANUALES.Item("CRED").AcumuladoMensual
                End If

            Else
                mt_CONCEPTOS.Item("IMP1").Total = 0
                mt_CONCEPTOS.Item("CRED").Total = 0
                mt_CONCEPTOS.Item("SUBS").Total = 0
            End If

            '----------------------------------------------------------------------
            ' 2009/03/26.  COMPARACIÓN PARA EL  CREDITO CONTRA EL ISR  Y DETERMINAR SI GENERA CREDITO O IMPUESTOS.
            '----------------------------------------------------------------------
            isrSaldoporPagar = mt_CONCEPTOS.Item("IMP1").Total - mt_CONCEPTOS.Item("CRED").Total

            If isrSaldoporPagar > 0 Then
                If mt_PERIODO.IsMesFin = False Then
                    ' Outside month end, 51 is the net minus the month's accumulated 51A.
                    mt_CONCEPTOS.Item("51").Total = isrSaldoporPagar - mt_ANUALES.Item("51A").AcumuladoMensual
                Else
                    ' At month end the result is prorated by paid days less absences over nominal
                    ' days, e.g. 1200/28 × (28−2) ≈ 1114.29.
                    mt_CONCEPTOS.Item("51").Total = ((isrSaldoporPagar - mt_ANUALES.Item("51A").AcumuladoMensual) / DiasMes) * (DiasPagados - mt_CONCEPTOS.Item("DAUS").Total)
                End If

                mt_CONCEPTOS.Item("51A").Total = 0
            ElseIf isrSaldoporPagar < 0 Then
                If mt_PERIODO.IsMesFin = False Then
                    ' For TipoNomina "6" a negative net is prorated by worked days less absences,
                    ' and zero worked days give 0 to avoid dividing by zero.
                    If mt_PERIODO.TipoNomina.ToString.Trim <> "6" Then
                        mt_CONCEPTOS.Item("51A").Total = isrSaldoporPagar
                    Else
                        If DiasTrabajados <> 0 Then
                            mt_CONCEPTOS.Item("51A").Total = (isrSaldoporPagar / DiasTrabajados) * (DiasTrabajados - mt_CONCEPTOS.Item("DAUS").Total)
                        Else
                            mt_CONCEPTOS.Item("51A").Total = 0
                        End If
                    End If
                Else
                    mt_CONCEPTOS.Item("51A").Total = (isrSaldoporPagar / DiasMes) * (DiasPagados - mt_CONCEPTOS.Item("DAUS").Total)
                End If

                mt_CONCEPTOS.Item("51").Total = 0
            End If

            ' Override order matches d_51_ISPT_ in effect: a captured 51 clears 51A, and a
            ' captured 51A, checked last, clears 51 and wins.
            If mt_CONCEPTOS.Item("51").Capturado = True Then
                If mt_CONCEPTOS.Item("51").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap1
                ElseIf mt_CONCEPTOS.Item("51").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap2
                ElseIf mt_CONCEPTOS.Item("51").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap3
                End If
                mt_CONCEPTOS.Item("51A").Total = 0
            End If

            If mt_CONCEPTOS.Item("51A").Capturado = True Then
                If mt_CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap1
                ElseIf mt_CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap2
                ElseIf mt_CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap3
                End If
                mt_CONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' Reports the worker's key with the error; totals already written stay in place.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mt_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper that passes the Operacion string through unchanged to the shared mixed ISR
    ''' routine.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always projects the current period's PGR1 to DiasProyecta days, applies the bracket tax and
    ''' credit, and prorates both back by the days counted; no month-to-date values are read, so
    ''' mANUALES has no effect. Example: PGR1 2000 over 10 days with DiasProyecta 30 gives base
    ''' 6000, and the table tax is multiplied by 10/30.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mt_TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim mt_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mt_PERIODO As CLS_PERIODO
        Dim mt_ANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            mt_TRABAJADOR = mTRABAJADOR
            mt_CONCEPTOS = mCONCEPTOS
            mt_PERIODO = mPERIODO
            mt_ANUALES = mANUALES

            Dim TablaImpuesto As System.Data.DataTable
            Dim tablaSubsidio As System.Data.DataTable
            Dim limiteInferior, cuotaFija, excedente, subsidioTotal, creditoTotal, impuestoTotal, limiteSuperior, calculoSubsidio, calculoIsr, isrSaldoporPagar, isrDevolver As Double
            Dim ISR_SALDO_A_FAVOR_MESES_ANTERIORES, AJUSTE_ISR_CANTIDAD_PAGADA As Double
            Dim subsidioTotalSinEmp, creditoTotalSinemp As Double
            Dim TotalDias, FactorProyecta As Double
            Dim DIASPERIODO As Double = gPARAMS02.DiasProyecta
            '----------------------------------------------------------------------
            'SUBSIDIO ISR PERIODO EMPLEO
            '----------------------------------------------------------------------
            TotalDias = mt_CONCEPTOS.Item("DVIG").Total + mt_CONCEPTOS.Item("DPEND").Total + mt_CONCEPTOS.Item("DVAC").Total + mt_CONCEPTOS.Item("DIASC").Total + mt_CONCEPTOS.Item("SEPD").Total + mt_CONCEPTOS.Item("DFXV").Total
            TotalDias = TotalDias - mt_CONCEPTOS.Item("DAUS").Total


            Dim BaseEventual As Double
            Dim recalculo As Boolean = False

            If mt_CONCEPTOS.Item("PGR1").Total > 0 Then
                ' Zero or negative days give a base of 0 instead of dividing by zero.
                BaseEventual = IIf(TotalDias > 0, (mt_CONCEPTOS.Item("PGR1").Total / TotalDias) * DIASPERIODO, 0)
                If mt_CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap1
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
                ElseIf mt_CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap2
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total

                ElseIf mt_CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("PGR1").Total = mt_CONCEPTOS.Item("PGR1").Cap3
                    BaseEventual = mt_CONCEPTOS.Item("PGR1").Total
                End If

                Dim impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseEventual)
                Dim limite As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseEventual)
                Dim cuota As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseEventual)

                limiteInferior = impuestos.LimiteInferior
                cuotaFija = impuestos.CuotaFija
                excedente = (impuestos.Excedente / 100)
                impuestoTotal = ((BaseEventual - limiteInferior) * excedente) + cuotaFija
                ' Converts the projected monthly tax back to this period's days, e.g. 900/30 × 10
                ' = 300.
                impuestoTotal = (impuestoTotal / DIASPERIODO) * TotalDias

                mt_CONCEPTOS.Item("IMP1").Total = impuestoTotal
                ' A captured IMP1 takes the first nonzero Cap, replacing the prorated tax.
                If mt_CONCEPTOS.Item("IMP1").Capturado = True Then
                    If mt_CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        mt_CONCEPTOS.Item("IMP1").Total = mt_CONCEPTOS.Item("IMP1").Cap1
                    ElseIf mt_CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        mt_CONCEPTOS.Item("IMP1").Total = mt_CONCEPTOS.Item("IMP1").Cap2
                    ElseIf mt_CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        mt_CONCEPTOS.Item("IMP1").Total = mt_CONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                mt_CONCEPTOS.Item("SUBS").Total = 0

                creditoTotal = cuota.CuotaFija
                creditoTotal = (creditoTotal / DIASPERIODO) * TotalDias

                mt_CONCEPTOS.Item("CRED").Total = creditoTotal
                ' CRED captures are applied whenever any Cap is nonzero, without checking
                ' Capturado, unlike IMP1 above.
                If mt_CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("CRED").Total = mt_CONCEPTOS.Item("CRED").Cap1
                ElseIf mt_CONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("CRED").Total = mt_CONCEPTOS.Item("CRED").Cap2
                ElseIf mt_CONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("CRED").Total = mt_CONCEPTOS.Item("CRED").Cap3
                End If

            Else
                mt_CONCEPTOS.Item("IMP1").Total = 0
                mt_CONCEPTOS.Item("SUBS").Total = 0
                mt_CONCEPTOS.Item("CRED").Total = 0
            End If

            ' SUBS is zero on both paths above, so the net is effectively IMP1 minus CRED.
            isrSaldoporPagar = mt_CONCEPTOS.Item("IMP1").Total - (mt_CONCEPTOS.Item("SUBS").Total + mt_CONCEPTOS.Item("CRED").Total)

            If isrSaldoporPagar > 0 Then
                mt_CONCEPTOS.Item("51").Total = isrSaldoporPagar
                mt_CONCEPTOS.Item("51A").Total = 0
            ElseIf isrSaldoporPagar < 0 Then
                mt_CONCEPTOS.Item("51").Total = 0
                mt_CONCEPTOS.Item("51A").Total = isrSaldoporPagar
            End If

            ' A captured 51 clears 51A first; if every Cap is zero, 51 keeps the computed amount.
            If mt_CONCEPTOS.Item("51").Capturado = True Then
                mt_CONCEPTOS.Item("51A").Total = 0
                If mt_CONCEPTOS.Item("51").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap1
                ElseIf mt_CONCEPTOS.Item("51").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap2
                ElseIf mt_CONCEPTOS.Item("51").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51").Total = mt_CONCEPTOS.Item("51").Cap3
                End If

            End If

            ' Checked last, so a captured 51A overrides a captured 51 and leaves 51 at zero.
            If mt_CONCEPTOS.Item("51A").Capturado = True Then
                mt_CONCEPTOS.Item("51").Total = 0
                If mt_CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap1
                ElseIf mt_CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap2
                ElseIf mt_CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    mt_CONCEPTOS.Item("51A").Total = mt_CONCEPTOS.Item("51A").Cap3
                End If

            End If

        Catch ex As Exception
            ' Errors are shown per worker key and the method returns with whatever totals were
            ' already set.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mt_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
