' Computes the payroll concepts coded 51 through 51J for one worker and one period, reading and
' writing entries of the concept collection by their string codes. Most routines set a Total from
' other concepts, pending balances or rows of CLS_TABLAS_IMPUESTOS, then let captured values
' (Cap1, Cap2, Cap3) override it. d_51_ISPT_Proyecta and d_51_ISPT_SA_ tax the base PGR1 by
' bracket and split the net between 51 for a positive amount and 51A for zero or negative.
' Routines share state through the collections, so a caller must run them in the order their reads
' need, for example 51J before 51F. Each routine catches its own errors and shows them in a
' message box, leaving any totals already written in place.
#Region "Imports"

Imports System.Data.SqlClient
Imports MinetraCore
Imports MinetraCore.MOD_FUNCIONES

#End Region

Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

#Region "Formulas 51 AL 52"

    ''' <summary>
    ''' Spreads what the month still owes evenly over the periods left in the month. The period's
    ''' base PGR1 is projected to a monthly figure, taxed with the GetTablaImpuestos113 row, reduced
    ''' by what the month already accumulated, then divided by the periods left. Example:
    ''' SecuenciasMes 4 and SecuenciaActual 2 give 3 periods; PGR1 Total 5000 with 4000 accumulated
    ''' projects to 19000; a row with lower limit 15000, fixed fee 1000 and rate 10 gives 1400, less
    ''' 800 already withheld leaves 600, so IMP1 is 200.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cIMPUESTO As CLS_TABLAS_IMPUESTOS
            Dim cIMPUESTOSubsidio As CLS_TABLAS_IMPUESTOS
            Dim cSUBSIDIO As CLS_TABLAS_IMPUESTOS
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ImpuestoMarginal As Double
            Dim ISPT As Double
            Dim subsidio As Double
            Dim ImpuestoNeto As Double
            Dim PGR1 As Double
            Dim PeriodosProyectar As Integer

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Counts the current period and those after it in the month; clamping to 1 keeps the
            ' later divisions off zero and stops a sequence past the month's end from projecting a
            ' negative base.
            PeriodosProyectar = periodo.SecuenciasMes - periodo.SecuenciaActual + 1
            If PeriodosProyectar <= 0 Then
                PeriodosProyectar = 1
            End If

            ' A captured PGR1 replaces both the period Total and the projected base, so Cap1 must
            ' already be the whole month's amount; no projection or accumulated amount is added to
            ' it.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PGR1 = CONCEPTOS("PGR1").Total
            Else
                PGR1 = CONCEPTOS("PGR1").Total * PeriodosProyectar + anuales("PGR1").AcumuladoMensual
            End If

            ' The test uses the period Total, not the projected base, so a period with no taxable
            ' income zeroes IMP1, CRED and SUBS even when earlier periods of the month accumulated
            ' income.
            If CONCEPTOS("PGR1").Total > 0 Then
                cIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                cIMPUESTOSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                cSUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                '*****   ISPT 1   **********
                If CONCEPTOS("IMP1").Capturado Then
                    ' The captured amount is still divided by the period count further down, so it
                    ' is treated as a monthly figure.
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    ' Bracket arithmetic: tax = fixed fee + (base − lower limit) × rate, where the
                    ' row stores the rate as a percentage, hence the division by 100.
                    LimiteInferior = cIMPUESTO.LimiteInferior
                    CuotaFija = cIMPUESTO.CuotaFija
                    Excedente = cIMPUESTO.Excedente / 100
                    ImpuestoMarginal = (PGR1 - LimiteInferior) * Excedente
                    ISPT = ImpuestoMarginal + CuotaFija

                    ' Subtracting the month's accumulated IMP1 leaves only what is still to be
                    ' withheld; the result goes negative when earlier periods withheld more than
                    ' the projection now requires.
                    CONCEPTOS("IMP1").Total = ISPT - anuales("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed fee of the GetTablaImpuestos115 row for the
                    ' projected base, less the credit already accumulated this month.
                    subsidio = cSUBSIDIO.CuotaFija
                    CONCEPTOS("CRED").Total = subsidio - anuales("CRED").AcumuladoMensual
                End If


                ' Both values, captured or computed, are monthly remainders; dividing by the
                ' period count gives this period's share.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / PeriodosProyectar
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / PeriodosProyectar

            Else
                ' With no base there is nothing to project, so the three concepts are cleared and
                ' the net below comes out 0.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            ' If the net is exactly zero, 51 and 51A are both 0.
            ImpuestoNeto = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            '********************************************************************
            '******  IMPUESTO NETO
            '********************************************************************
            If ImpuestoNeto > 0 Then
                ' A positive net goes to 51; otherwise the whole net, zero or negative, goes to
                ' 51A, so 51A carries amounts in the worker's favour with a negative sign.
                CONCEPTOS("51").Total = ImpuestoNeto
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ImpuestoNeto
            End If

            ' A captured 51 takes its first nonzero value of Cap1, Cap2, Cap3, keeping the
            ' computed Total if all three are 0, and always clears 51A.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If

                CONCEPTOS("51A").Total = 0
            End If
            ' This check runs after the 51 check, so when both concepts are captured 51A wins and
            ' 51 ends at 0.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If

                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing
    ''' Operacion through unchanged; an exception from it is shown without the worker's Clave.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal Operacion As String)

        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Converts the period's base to a monthly equivalent by days, applies the rows from
    ''' GetTablaImpuestos113, 114 and 115, and scales each result back to the period's days.
    ''' Example: DNOM 15 and DPEND 0 give 15 days; PGR1 6000 becomes 6000 / 15 × 30.4166 = 12166.64;
    ''' a monthly tax of 1200 becomes 1200 / 30.4166 × 15 ≈ 591.78 for IMP1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim cIMPUESTO As CLS_TABLAS_IMPUESTOS
            Dim cIMPUESTOSubsidio As CLS_TABLAS_IMPUESTOS
            Dim cSUBSIDIO As CLS_TABLAS_IMPUESTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ImpuestoMarginal As Double
            Dim ISPT As Double
            Dim subsidio As Double
            Dim ImpuestoNeto As Double
            Dim Pgr1DiasxMes As Double = gPARAMS02.DiasProyecta
            ' The month length used is fixed at 30.4166; the value just read from
            ' gPARAMS02.DiasProyecta is replaced before any use.
            Pgr1DiasxMes = 30.4166
            Dim Pgr1DiasPeriodo As Double
            Dim PGR1 As Double
            Dim LimiteInferiorSubs As Double
            Dim CuotaFijaSubs As Double
            Dim ExcedenteSubs As Double
            Dim ImpuestoMarginalsubs As Double
            Dim ISPTsubs As Double
            Dim ImpuestoNetoSubs As Double

            ' Every scaling below divides or multiplies by these days; with zero days the Double
            ' division yields Infinity or NaN rather than raising an error.
            Pgr1DiasPeriodo = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            PGR1 = CONCEPTOS("PGR1").Total / Pgr1DiasPeriodo * Pgr1DiasxMes
            ' Here the overrides apply whenever a Cap value is nonzero, without checking
            ' Capturado, and the monthly base is recomputed from the overriding Total.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1

                PGR1 = CONCEPTOS("PGR1").Total / Pgr1DiasPeriodo * Pgr1DiasxMes
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2

                PGR1 = CONCEPTOS("PGR1").Total / Pgr1DiasPeriodo * Pgr1DiasxMes
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3

                PGR1 = CONCEPTOS("PGR1").Total / Pgr1DiasPeriodo * Pgr1DiasxMes
            End If

            cIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            cIMPUESTOSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            cSUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            '*****   ISPT 1   **********
            LimiteInferior = cIMPUESTO.LimiteInferior
            ' Same bracket arithmetic as the projection routine, on the monthly-equivalent base;
            ' the result is monthly and is scaled to the period right after.
            CuotaFija = cIMPUESTO.CuotaFija
            Excedente = cIMPUESTO.Excedente / 100
            ImpuestoMarginal = (PGR1 - LimiteInferior) * Excedente
            ISPT = ImpuestoMarginal + CuotaFija

            CONCEPTOS("IMP1").Total = ISPT / Pgr1DiasxMes * Pgr1DiasPeriodo
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If

            End If

            '*****   Subsidio Al Empleo   **********

            LimiteInferiorSubs = cIMPUESTOSubsidio.LimiteInferior
            ' The subsidy amount multiplies the excess over the GetTablaImpuestos114 lower limit
            ' by both the 113 row's rate and the 114 row's rate, then adds the 114 row's fixed
            ' fee.
            CuotaFijaSubs = cIMPUESTOSubsidio.CuotaFija
            ExcedenteSubs = cIMPUESTOSubsidio.Excedente / 100
            ImpuestoMarginalsubs = (PGR1 - LimiteInferiorSubs) * Excedente * ExcedenteSubs

            ISPTsubs = ImpuestoMarginalsubs + CuotaFijaSubs


            ' FactorSubcidio splits ISPTsubs into SUBS (the factor's share) and SUBN (the rest),
            ' both scaled to period days, so SUBS + SUBN equals the scaled ISPTsubs. Example:
            ' factor 0.4 and ISPTsubs 500 give 200 to SUBS and 300 to SUBN before scaling.
            subsidio = ISPTsubs * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = subsidio / Pgr1DiasxMes * Pgr1DiasPeriodo
            CONCEPTOS("SUBN").Total = (ISPTsubs - subsidio) / Pgr1DiasxMes * Pgr1DiasPeriodo

            '*****   Credito al salario     **********
            Dim CreditoSalario As Double
            ' CRED is the 115 row's fixed fee scaled to period days; as with PGR1, any nonzero Cap
            ' value replaces it regardless of Capturado.
            CreditoSalario = cSUBSIDIO.CuotaFija
            CONCEPTOS("CRED").Total = CreditoSalario / Pgr1DiasxMes * Pgr1DiasPeriodo
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If
            '********************************************************
            '******  IMPUESTO NETO
            '********************************************************
            ImpuestoNeto = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            ' Unlike the projection routine, the net here subtracts both SUBS and CRED from IMP1
            ' before the same 51/51A split.
            If ImpuestoNeto > 0 Then
                CONCEPTOS("51").Total = ImpuestoNeto
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ImpuestoNeto
            End If

            ' A captured 51 does not clear 51A here, and the 51A override that follows ignores
            ' Capturado, so both concepts can end nonzero when both carry Cap values.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes extra withholding 51B for concepts 30, 21 and 29 whose Reglamento is 86: each
    ''' taxable amount is prorated to 30 days of a year, added to 30 days of SueldoDiario, and the
    ''' tax increase divided by the prorated amount gives a rate applied to the whole taxable
    ''' amount. Example: SueldoDiario 300 gives 9000; concept 30 Total 10000 with EX30 2000 leaves
    ''' 8000, prorated to about 657.53; a tax rise of 98.63 gives rate 0.15, so 51B gains 1200.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim BaseGravable As Double
        Dim BaseGravableXdia As Double
        Dim ISPTDIF As Double
        Dim GravablexDia As Double
        Dim ISPTxDia As Double
        Dim ValorISPT30 As Double
        Dim ValorISPT51 As Double
        Dim ValorISPT29 As Double
        Dim calculoISPT51B As Double
        Dim calculoISPT51 As Double
        Dim calculoISPT29 As Double
        Dim ISPTTotal As Double

        Dim ImpuestoMarginal As Double
        Dim lgrIMporteExceden30 As Double
        Dim lgrIMporteExceden21 As Double
        Dim lgrIMporteExceden29 As Double
        Dim lgrBaseGravableISPT30 As Double
        Dim lgrBaseGravableISPT21 As Double
        Dim lgrBaseGravableISPT29 As Double
        Dim lgrGravablexDia30 As Double
        Dim lgrCalculoISPT30 As Double
        Dim lgrISPTxDia30 As Double
        Dim lgrGravablexDia21 As Double
        Dim lgrCalculoISPT21 As Double
        Dim lgrISPTxDia21 As Double
        Dim lgrGravablexDia29 As Double
        Dim lgrCalculoISPT29 As Double
        Dim lgrISPTxDia29 As Double
        Dim DiasDeMes28 As Integer

        Dim IMPUESTO As New CLS_IMPUESTOS
        Dim IMPUESTO130 As New CLS_IMPUESTOS
        Dim IMPUESTO130est As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS
            calculoISPT29 = 0
            calculoISPT51B = 0
            calculoISPT51 = 0
            ' The month is taken as 30 days both for the salary base and for the 30/365 proration.
            DiasDeMes28 = 30

            BaseGravable = mTRABAJADOR.SueldoDiario * DiasDeMes28
            ' IMPUESTO keeps the tax on salary alone; each concept below is taxed on salary plus
            ' its prorated amount and compared against this value.
            IMPUESTO.CalculoReglamento113SinSubsEmp_(BaseGravable)

            If CONCEPTOS("30").Reglamento = 86 Then
                If CONCEPTOS("51B").Capturado Then
                    calculoISPT51B = CONCEPTOS("51B").Cap1
                Else
                    lgrIMporteExceden30 = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total '30
                    lgrGravablexDia30 = (lgrIMporteExceden30 / 365) * DiasDeMes28
                    lgrBaseGravableISPT30 = BaseGravable + lgrGravablexDia30
                    IMPUESTO130.CalculoReglamento113SinSubsEmp_(lgrBaseGravableISPT30)

                    ISPTDIF = IMPUESTO130.ISPT - IMPUESTO.ISPT

                    If lgrGravablexDia30 <> 0 Then
                        lgrISPTxDia30 = ISPTDIF / lgrGravablexDia30
                        calculoISPT51B = lgrIMporteExceden30 * lgrISPTxDia30
                    Else
                        calculoISPT51B = 0
                    End If
                    ' Any capture with a nonzero Cap1 on 890Z or 590Z drops the concept-30 part;
                    ' VB's And/Or do not short-circuit, so all four lookups run.
                    If (CONCEPTOS("890Z").Capturado Or CONCEPTOS("590Z").Capturado) And ((CONCEPTOS("890Z").Cap1 <> 0) Or (CONCEPTOS("590Z").Cap1 <> 0)) Then
                        calculoISPT51B = 0
                    End If
                End If
            Else
                calculoISPT51B = 0
            End If

            If CONCEPTOS("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps as concept 30 but without the capture or
                ' 890Z/590Z checks; its part is discarded later only when 51B is captured.
                lgrIMporteExceden21 = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total '21
                lgrGravablexDia21 = (lgrIMporteExceden21 / 365) * DiasDeMes28
                lgrBaseGravableISPT21 = BaseGravable + lgrGravablexDia21
                IMPUESTO130est.CalculoReglamento113SinSubsEmp_(lgrBaseGravableISPT21)

                ISPTDIF = IMPUESTO130est.ISPT - IMPUESTO.ISPT

                If lgrGravablexDia21 <> 0 Then
                    lgrISPTxDia21 = ISPTDIF / lgrGravablexDia21
                    calculoISPT51 = lgrIMporteExceden21 * lgrISPTxDia21
                Else
                    calculoISPT51 = 0
                End If
            Else
                calculoISPT51 = 0
            End If

            If CONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total, with no exempt amount subtracted.
                lgrIMporteExceden29 = CONCEPTOS("29").Total '29
                lgrGravablexDia29 = (lgrIMporteExceden29 / 365) * DiasDeMes28
                lgrBaseGravableISPT29 = BaseGravable + lgrGravablexDia29
                ' IMPUESTO130est is reused; recalculating overwrites the concept-21 result, which
                ' no longer matters because that part is already held in calculoISPT51.
                IMPUESTO130est.CalculoReglamento113SinSubsEmp_(lgrBaseGravableISPT29)

                ISPTDIF = IMPUESTO130est.ISPT - IMPUESTO.ISPT

                If lgrGravablexDia29 <> 0 Then
                    lgrISPTxDia29 = ISPTDIF / lgrGravablexDia29
                    calculoISPT29 = lgrIMporteExceden29 * lgrISPTxDia29
                Else
                    calculoISPT29 = 0
                End If
            Else
                calculoISPT29 = 0
            End If

            ' A captured 51B takes Cap1 alone and discards all three computed parts; otherwise the
            ' sum is floored at 0, since a negative taxable amount can pull it below zero.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                CONCEPTOS("51B").Total = calculoISPT51B + calculoISPT51 + calculoISPT29
                If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0

            End If

            ' This runs after 51B is set, so on these special periods 51B keeps its value while
            ' 51, 51A, IMP1 and CRED are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                'Aunque el periodo sea complemento de PTU por definición no se debe calcular ISR.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C to PGR3 times the average rate that a full month of SueldoDiario bears, with days
    ''' from the calendar month of FechaInicial. Example: SueldoDiario 400 in a 31-day month gives
    ''' 12400; a tax of 1240 on it is a rate of 0.1, so PGR3 5000 gives 51C = 500. A negative result
    ''' is written, as a positive amount, to concept 800 and 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim DiasDeMes As Integer
        Dim BaseGravable As Double
        Dim PGR3 As Double
        Dim ImpuestoMarginal As Double
        Dim Costo_ISPT As Double = 0
        Dim ISPT As Double
        Dim IMPUESTO As New CLS_IMPUESTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim lgrConcepto As CLS_CONCEPTO

        Try
            lgrConcepto = mCONCEPTOS("51C")
            ' Unlike most overrides here, a captured 51C with all three Cap values at 0 sets Total
            ' to 0 instead of computing it.
            If lgrConcepto.Capturado Then
                If lgrConcepto.Cap1 <> 0 Then
                    lgrConcepto.Total = lgrConcepto.Cap1
                ElseIf lgrConcepto.Cap2 <> 0 Then
                    lgrConcepto.Total = lgrConcepto.Cap2
                ElseIf lgrConcepto.Cap3 <> 0 Then
                    lgrConcepto.Total = lgrConcepto.Cap3
                Else
                    lgrConcepto.Total = 0

                End If
            Else

                DiasDeMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                BaseGravable = mTRABAJADOR.SueldoDiario * DiasDeMes
                IMPUESTO.CalculoReglamento113SinSubsEmp_(BaseGravable)
                Costo_ISPT = IMPUESTO.ISPT / BaseGravable

                PGR3 = mCONCEPTOS("PGR3").Total

                ImpuestoMarginal = PGR3 * Costo_ISPT

                If ImpuestoMarginal < 0 Then
                    mCONCEPTOS("800").Total = ImpuestoMarginal * -1
                    lgrConcepto.Total = 0
                Else
                    lgrConcepto.Total = ImpuestoMarginal
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only on a captured 51D: a negative Cap1 replaces the Total of 890Z as a positive
    ''' amount, a positive Cap1 replaces that of 590Z, and Cap1 0 writes neither. Either way 51D is
    ''' then fully reset, Capturado included, so a second call does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'Para el caso de ajuste por baja, seguramente genera un nuevo registro de ispt en la nomina anterior a la de baja.

            'Solo actualiza los concepto para que se vea reflejado en el pantallas de nomina.

            Dim lgrConceptoISR51D As CLS_CONCEPTO
            Dim lgrConceptoISR590Z As CLS_CONCEPTO
            Dim lgrConceptoISR890Z As CLS_CONCEPTO

            lgrConceptoISR51D = mCONCEPTOS("51D")
            If lgrConceptoISR51D.Capturado Then
                'Respaldar el monto del 51D en el concepto correspondiente 590Z o 890Z
                If lgrConceptoISR51D.Cap1 <> 0 Then
                    If lgrConceptoISR51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = lgrConceptoISR51D.Cap1 * -1
                    ElseIf lgrConceptoISR51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = lgrConceptoISR51D.Cap1
                    End If
                End If

                'Limpiar información del concepto 51D. 

                'Solo el ISR


                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Any nonzero Cap value replaces 51B's Total in the order Cap1, Cap2, Cap3, without checking
    ''' Capturado; with all three at 0 the Total already in the concept is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Indemnizacion As Double


            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured 51C takes Cap1 or 0, ignoring Cap2 and Cap3. Otherwise each pending 51C balance
    ''' in mSALDOS adds at most its Descuento: Saldo 500 with Descuento 200 adds 200 and leaves
    ''' Saldo 300, while Saldo 150 with Descuento 200 adds 150 and leaves 0. Amounts accumulate onto
    ''' any existing Total and across matching balances, but Saldo keeps only the last match's
    ''' remainder.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            'Recueperar el saldo despues de aplicar impuestos
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1

                Else
                    mCONCEPTOS("51C").Total = 0

                End If
            Else
                Dim SaldoCreditoAlsalario As Double

                Dim Sd As CLS_SALDOS
                If Not mSALDOS Is Nothing Then
                    'Saldos pendientes por subsidio
                    For Each Sd In mSALDOS
                        If Sd.ClaveConcepto = "51C" Then
                            SaldoCreditoAlsalario = Sd.Saldo - Sd.Descuento
                            ' IIf evaluates both branches and returns Object, so the chosen value
                            ' is converted back to Double on assignment.
                            mCONCEPTOS("51C").Total += IIf(SaldoCreditoAlsalario > 0, Sd.Descuento, Sd.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(SaldoCreditoAlsalario > 0, SaldoCreditoAlsalario, 0)
                        End If
                    Next
                End If
            End If



        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same override pattern as d_51B_AJUSTE_ISPT_, applied to 51E: the first nonzero Cap value
    ''' wins regardless of Capturado, and with none the existing Total stays.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Indemnizacion As Double


            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Formulas51 AL 52 Aguinaldo"
    ''' <summary>
    ''' A captured 51B takes Cap1 only, even when it is 0; Exento and Gravado are cleared on every
    ''' call, captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If

            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51C: a captured Cap1 overrides the Total and the exempt and taxed parts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51C").Capturado Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If

            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51D; if d_51D_AjusteAnualIspt ran earlier, 51D is no longer captured and
    ''' its Total stays at the 0 that routine wrote.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51D").Capturado Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If

            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51E: Cap1 overrides when captured, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Capturado Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            End If

            CONCEPTOS("51E").Exento = 0
            CONCEPTOS("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' 51G is always 10% of the 01A Total, with no capture override; 01A of 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim cIMPUESTO As CLS_TABLAS_IMPUESTOS
            Dim cIMPUESTOSubsidio As CLS_TABLAS_IMPUESTOS
            Dim cSUBSIDIO As CLS_TABLAS_IMPUESTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ImpuestoMarginal As Double
            Dim ISPT As Double
            Dim subsidio As Double
            Dim ImpuestoNeto As Double

            Dim ImporteTotalHonorarios As Double
            Dim importeISPT As Double

            ImporteTotalHonorarios = CONCEPTOS("01A").Total
            importeISPT = ImporteTotalHonorarios * 0.1
            CONCEPTOS("51G").Total = importeISPT

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51H: Cap1 overrides when captured, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51H").Capturado Then
                CONCEPTOS("51H").Total = CONCEPTOS("51H").Cap1
            End If

            CONCEPTOS("51H").Exento = 0
            CONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51I: Cap1 overrides when captured, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51I").Capturado Then
                CONCEPTOS("51I").Total = CONCEPTOS("51I").Cap1
            End If

            CONCEPTOS("51I").Exento = 0
            CONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, 51J is 16% of 01A with a negative sign: 01A of 10000 gives −1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51J").Capturado Then
                CONCEPTOS("51J").Total = CONCEPTOS("51J").Cap1
            Else
                CONCEPTOS("51J").Total = CONCEPTOS("01A").Total * 0.16 * -1
            End If

            CONCEPTOS("51J").Exento = 0
            CONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 51F reads 51J's Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first. The uncaptured value
    ''' is two thirds of 51J with the sign flipped back: 51J of −1600 gives 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51F").Capturado Then
                CONCEPTOS("51F").Total = CONCEPTOS("51F").Cap1
            Else
                CONCEPTOS("51F").Total = CONCEPTOS("51J").Total / 3 * 2 * -1
            End If

            CONCEPTOS("51F").Exento = 0
            CONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
