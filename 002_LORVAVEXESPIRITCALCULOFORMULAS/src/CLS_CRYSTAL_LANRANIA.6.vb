' Calculates individual payroll concepts for one worker and period, writing every result into the
' shared concept collection that is keyed by code strings; results are not returned. The earning
' methods set a concept's Total, usually add it into the running "PGR1" total, and split it into
' Exento and Gravado. The d_51 methods then read "PGR1" as their taxable base, fill "IMP1" and
' "CRED", and put their difference into "51" when positive or "51A" when negative. Because of
' this, the earnings must run before a d_51 method. Each method catches its own errors and shows
' them in a message box, so the caller is never told that a calculation stopped partway.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_LANRANIA : Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept "45A" from a captured monthly amount prorated by worked days, or, when
    ''' nothing is captured, from 10% of the daily salary with a cap. The company code, branch and
    ''' category decide which of these applies. Combinations that no block matches leave the total
    ''' at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTO_ANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Try
            ' The reset is needed because the total is later added into "PGR1" whatever happens.
            ' Without it, a value left from an earlier run would be counted again.
            CONCEPTOS("45A").Total = 0.0#

            TRABAJADOR.LoadKardexBasico()

            Dim DiasPeriodo As Double
            Dim DiasReales As Double
            Dim DiasMes As Double
            Dim DiasAcumulados As Double

            Dim ISN_Periodo As Double
            Dim SUELDO_MINIMO As Double

            ' Calendar days of the month in which the period starts, so a leap-year February gives
            ' 29. The non-"C" categories use this as the proration divisor.
            DiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Days actually paid in this period: the sum of four day concepts, minus "DAUS", plus
            ' "DIASO". For example, DVIG 15, DAUS 2 and DIASO 0 give 13.
            DiasReales = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasReales -= CONCEPTOS("DAUS").Total
            DiasReales += CONCEPTOS("DIASO").Total

            ' Same day formula, applied to the month-to-date accumulations of the annual
            ' collection instead of the current period.
            DiasAcumulados = CONCEPTO_ANUAL("DVIG").AcumuladoMensual + CONCEPTO_ANUAL("DVAC").AcumuladoMensual + CONCEPTO_ANUAL("SEPD").AcumuladoMensual + CONCEPTO_ANUAL("DPEND").AcumuladoMensual
            DiasAcumulados -= CONCEPTO_ANUAL("DAUS").AcumuladoMensual
            DiasAcumulados += CONCEPTO_ANUAL("DIASO").AcumuladoMensual

            DiasPeriodo = DiasReales + DiasAcumulados

            SUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, mPERIODO)

            ' Cap amount: minimum wage times paid days, rounded to whole units. Math.Round
            ' defaults to round-half-to-even, so 100.5 × 15 = 1507.5 becomes 1508.
            ISN_Periodo = SUELDO_MINIMO * DiasReales
            ISN_Periodo = Math.Round(ISN_Periodo, 0)

            ' Captured case: Cap1 is a monthly amount paid in proportion to DiasReales. Category
            ' "C" always divides by a fixed 30 days, other categories by DiasMes. The company and
            ' branch tests exclude each other, so at most one block writes the total.
            If (CONCEPTOS("45A").Capturado) Then

                If (TRABAJADOR.ClaveCompania.Trim() = "001" Or TRABAJADOR.ClaveCompania.Trim() = "004") Then

                    If (TRABAJADOR.CategoriaFactor.Trim() = "C") Then

                        ' Example: Cap1 1500 with 15 days gives 1500 / 30 × 15 = 750. In a 31-day
                        ' month the other categories would get 1500 / 31 × 15 ≈ 725.81.
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasReales

                    Else

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasMes) * DiasReales

                    End If


                End If


                ' For company "005" the branch also matters. Only branches "005" and "012" are
                ' prorated; any other branch leaves "45A" at zero.
                If (TRABAJADOR.ClaveCompania.Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() = "005") Then


                    If (TRABAJADOR.CategoriaFactor.Trim() = "C") Then

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasReales

                    Else

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasMes) * DiasReales

                    End If


                End If


                If (TRABAJADOR.ClaveCompania.Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() = "012") Then


                    If (TRABAJADOR.CategoriaFactor.Trim() = "C") Then

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasReales

                    Else

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasMes) * DiasReales

                    End If


                End If


                If (TRABAJADOR.ClaveCompania.Trim() = "002" Or TRABAJADOR.ClaveCompania.Trim() = "003") Then

                    If (TRABAJADOR.CategoriaFactor.Trim() = "C") Then

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasReales

                    Else

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasMes) * DiasReales

                    End If


                End If


                ' In the captured case, company "006" prorates only category "S". Any other
                ' category of that company keeps the zero set at the start.
                If (TRABAJADOR.ClaveCompania.Trim() = "006") Then

                    If (TRABAJADOR.CategoriaFactor.Trim() = "S") Then

                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasMes) * DiasReales

                    End If

                End If

            Else

                ' Uncaptured case: only company "006", category "C", gets an amount. The cap is
                ' recomputed here from gPARAMS02.SalarioMinimoDf instead of the value from
                ' GetSalarioMinimo_.
                If (TRABAJADOR.ClaveCompania.Trim() = "006") Then

                    If (TRABAJADOR.CategoriaFactor.Trim() = "C") Then

                        SUELDO_MINIMO = gPARAMS02.SalarioMinimoDf

                        ISN_Periodo = SUELDO_MINIMO * DiasReales
                        ISN_Periodo = Math.Round(ISN_Periodo, 0)

                        ' Example: daily salary 500 and 15 days give 750. With a minimum wage of
                        ' 40 the cap is 600, so the total becomes 600.
                        CONCEPTOS("45A").Total = (TRABAJADOR.SueldoDiario * 0.1) * DiasReales

                        If (CONCEPTOS("45A").Total > ISN_Periodo) Then

                            CONCEPTOS("45A").Total = ISN_Periodo

                        End If

                    End If


                End If


            End If

            ' Accumulates into the running "PGR1" base that the d_51 methods read. Running this
            ' method twice for the same period would count "45A" twice.
            With CONCEPTOS("PGR1")

                .Total += CONCEPTOS("45A").Total

            End With


            ' Nothing is exempt, so the whole amount is taxable.
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento


        Catch EX As Exception

            ' The error is only displayed. Concepts already written, such as the zeroed "45A",
            ' keep their state.
            MessageBox.Show("p_45A_ComplementoVales : " + EX.Message)

        End Try

    End Function


    ''' <summary>
    ''' Fills concept "46" only when gPARAMS02.Subsidio_Incap is nonzero. Captures are taken in
    ''' priority order: Cap1 is days paid at 40% of the daily salary, Cap2 is days at the full daily
    ''' salary, Cap3 is a fixed amount. With all three at zero the total keeps its previous value.
    ''' Unlike the other earnings here, it is not added into "PGR1".
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            If gPARAMS02.Subsidio_Incap <> 0 Then

                If CONCEPTOS("46").Cap1 <> 0 Then
                    ' Example: daily salary 400 and Cap1 of 3 give 400 × 0.4 × 3 = 480.
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
                ElseIf CONCEPTOS("46").Cap2 <> 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("46").Cap2
                ElseIf CONCEPTOS("46").Cap3 <> 0 Then
                    CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                End If

                ' A setting of 1 makes the whole amount taxable. Any other nonzero setting makes
                ' it all exempt, so the two fields always sum to the total.
                CONCEPTOS("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, CONCEPTOS("46").Total)
                CONCEPTOS("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, CONCEPTOS("46").Total, 0)

            End If

        Catch EX As Exception

            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept "50" takes the first nonzero of Cap1, Cap2 and Cap3 as its amount. If all three are
    ''' zero the previous total stays, and it is still added into "PGR1".
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If CONCEPTOS("50").Cap1 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If

            With CONCEPTOS("PGR1")

                ' Adds the adjustment to the taxable base before any d_51 method reads it.
                .Total += CONCEPTOS("50").Total

            End With

            CONCEPTOS("50").Exento = 0.0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento

        Catch EX As Exception

            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept "56B" follows the same capture priority as "50": the first nonzero of Cap1, Cap2 and
    ''' Cap3. If none is set, the total is left unchanged.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If (CONCEPTOS("56B").Cap1 <> 0) Then
                CONCEPTOS("56B").Total = (CONCEPTOS("56B").Cap1)
            Else

                If (CONCEPTOS("56B").Cap2 <> 0) Then
                    CONCEPTOS("56B").Total = (CONCEPTOS("56B").Cap2)
                Else

                    If (CONCEPTOS("56B").Cap3 <> 0) Then
                        CONCEPTOS("56B").Total = (CONCEPTOS("56B").Cap3)
                    End If
                End If
            End If

            With CONCEPTOS("PGR1")

                ' The reimbursement is accumulated into "PGR1" and, through Exento = 0 below, is
                ' fully taxable.
                .Total += CONCEPTOS("56B").Total

            End With

            CONCEPTOS("56B").Exento = 0
            CONCEPTOS("56B").Gravado = CONCEPTOS("56B").Total - CONCEPTOS("56B").Exento

        Catch EX As Exception

            MessageBox.Show("p_56B_RembolsoInfonavit : " + EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes "51B" as the extra tax caused by concepts "08A", "31" and "31A" whose Reglamento is
    ''' 86, unless "51B" is captured. Each amount is turned into a monthly increment, and tax is
    ''' computed on the monthly salary with and without that increment. The resulting marginal rate
    ''' is applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim DIAS_MES As Integer

        Dim SueldoMensual As Double

        Dim ISR_31 As Double
        Dim ISR_51B As Double
        Dim PromedioDiario As Double
        Dim REGLAMENTO As Double


        Dim impto_113 As New CLS_IMPUESTOS
        Dim impto_N113 As New CLS_IMPUESTOS
        Dim impto_Coordinador As New CLS_IMPUESTOS


        Dim AUMENTO_diasImss As Double
        Dim aumento As Double

        Dim FACTOR As Double


        Try

            DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The base monthly salary always uses 30 days, regardless of how long the month is.
            SueldoMensual = (mTRABAJADOR.SueldoDiario * 30)

            ISR_31 = 0
            ISR_51B = 0


            ' Tax on the base salary alone. Each concept below compares its own recalculation
            ' against this ISPT.
            impto_113.CalculoReglamento113_(SueldoMensual)


            ' A captured "51B" takes Cap1 directly and skips all table calculations.
            If CONCEPTOS("51B").Capturado Then

                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1

            Else

                If CONCEPTOS("08A").Reglamento = 86 Then


                    REGLAMENTO = CONCEPTOS("08A").Total
                    ' The annual amount is spread to a monthly share over 30.4 days. For example,
                    ' 3650 gives 3650 / 365 × 30.4 = 304.
                    AUMENTO_diasImss = (REGLAMENTO / 365) * 30.4
                    PromedioDiario = SueldoMensual + AUMENTO_diasImss

                    impto_N113.CalculoReglamento113_(PromedioDiario)

                    ' Tax added by the increment. In the example, if ISPT rises from 1000 to 1060,
                    ' aumento is 60.
                    aumento = impto_N113.ISPT - impto_113.ISPT

                    ' A zero amount gives a zero increment. This guard keeps FACTOR from becoming
                    ' 0 / 0.
                    If AUMENTO_diasImss <> 0 Then

                        ' Marginal rate of the increment, applied to the whole amount. In the
                        ' example, 60 / 304 ≈ 0.1974, and 3650 × 0.1974 ≈ 720.39.
                        FACTOR = aumento / AUMENTO_diasImss
                        ISR_51B = REGLAMENTO * FACTOR

                    Else

                        ISR_51B = 0

                    End If


                Else

                    ISR_51B = 0

                End If


                ' Concepts "31" and "31A" accumulate into ISR_31, while "08A" went to ISR_51B.
                ' Both parts are summed at the end.
                If CONCEPTOS("31").Reglamento = 86 Then

                    ' For "31" only the part above "EX31" is taxed, so the amount is its total
                    ' minus that concept's total.
                    REGLAMENTO = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                    AUMENTO_diasImss = (REGLAMENTO / 365) * 30.4
                    PromedioDiario = SueldoMensual + AUMENTO_diasImss

                    ' impto_N113 is reused, and each branch reads ISPT right after its own
                    ' recalculation.
                    impto_N113.CalculoReglamento113_(PromedioDiario)

                    aumento = impto_N113.ISPT - impto_113.ISPT

                    If AUMENTO_diasImss <> 0 Then

                        FACTOR = aumento / AUMENTO_diasImss
                        ISR_31 += REGLAMENTO * FACTOR

                    Else

                        ISR_31 += 0

                    End If

                Else

                    ISR_31 += 0

                End If


                If CONCEPTOS("31A").Reglamento = 86 Then

                    REGLAMENTO = CONCEPTOS("31A").Total
                    AUMENTO_diasImss = (REGLAMENTO / 365) * 30.4
                    PromedioDiario = SueldoMensual + AUMENTO_diasImss

                    impto_N113.CalculoReglamento113_(PromedioDiario)

                    aumento = impto_N113.ISPT - impto_113.ISPT

                    If AUMENTO_diasImss <> 0 Then

                        FACTOR = aumento / AUMENTO_diasImss
                        ISR_31 += REGLAMENTO * FACTOR

                    Else

                        ISR_31 += 0

                    End If

                Else

                    ISR_31 += 0

                End If

                ' The combined extra tax is clamped so that "51B" is never negative.
                CONCEPTOS("51B").Total = ISR_31 + ISR_51B

                If CONCEPTOS("51B").Total < 0 Then
                    CONCEPTOS("51B").Total = 0
                End If

            End If


        Catch EX As Exception

            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + EX.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes the period tax from the table named by the period's Tabla_Ispt, with "PGR1" as the
    ''' base. When the base is zero or negative, both tax and subsidy are zero. Derived classes may
    ''' replace this method.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim BaseGravableAntes As Double
        Dim impuesto_RETENER As Double
        Dim SUBSIDIO_REAL As Double

        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim Diferencia As Double
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            BaseGravableAntes = CONCEPTOS("PGR1").Total

            impuesto_RETENER = 0.0#
            SUBSIDIO_REAL = 0.0#

            If (BaseGravableAntes > 0.0#) Then

                impuesto_RETENER = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), BaseGravableAntes)
                SUBSIDIO_REAL = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), BaseGravableAntes)

            End If

            CONCEPTOS("IMP1").Total = impuesto_RETENER
            CONCEPTOS("CRED").Total = SUBSIDIO_REAL


            ' A positive difference goes to "51" and a negative one to "51A", kept negative. For
            ' example, IMP1 350 and CRED 400 give "51A" = -50. A difference of exactly zero leaves
            ' both concepts as they were.
            Diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If (Diferencia > 0.0#) Then

                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0.0#

            ElseIf (Diferencia < 0.0#) Then

                CONCEPTOS("51").Total = 0.0#
                CONCEPTOS("51A").Total = Diferencia

            End If


            ' A captured "51" overrides the table result with the first nonzero of Cap1, Cap2 and
            ' Cap3, and clears "51A".
            If (CONCEPTOS("51").Capturado) Then

                CONCEPTOS("51A").Total = 0.0#



                If (CONCEPTOS("51").Cap1 <> 0) Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                Else

                    If (CONCEPTOS("51").Cap2 <> 0) Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    Else

                        If (CONCEPTOS("51").Cap3 <> 0) Then
                            CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                        End If

                    End If

                End If


            End If

            ' This check runs after the "51" one. If both are captured, "51A" wins and "51" ends
            ' at zero.
            If (CONCEPTOS("51A").Capturado) Then

                CONCEPTOS("51").Total = 0.0#


                If (CONCEPTOS("51A").Cap1 <> 0) Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                Else

                    If (CONCEPTOS("51A").Cap2 <> 0) Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    Else

                        If (CONCEPTOS("51A").Cap3 <> 0) Then
                            CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                        End If

                    End If

                End If

            End If


        Catch EX As Exception

            MessageBox.Show("d_51_ISPT_SegunTabla (" + TRABAJADOR.Clave.Trim() + "): " + EX.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes tax from the base-113 table using a taxable base that depends on the period. At
    ''' month end the base is the month-to-date "PGR1" plus this period. Otherwise it is this
    ''' period's pay projected to DiasProyecta days. The tax is then reduced to this period's share,
    ''' and the subsidy from table 115 is handled the same way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim PGR1 As Double
        Dim Impuesto As Double

        Dim Dias As Double
        Dim DiasP As Double
        Dim DiasA As Double


        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Porcentaje As Double
        Dim Subsidio As Double

        Dim Tabla113 As CLS_TABLAS_IMPUESTOS
        Dim Tabla114 As CLS_TABLAS_IMPUESTOS
        Dim Tabla115 As CLS_TABLAS_IMPUESTOS

        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim DIAS_PROYECTADOS As Double

        Dim Diferencia As Double

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            DIAS_PROYECTADOS = gPARAMS02.DiasProyecta

            ' Paid days in this period. This formula counts "DIASC" and has no "DIASO" term,
            ' unlike the "45A" day count.
            DiasP = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
            DiasP -= CONCEPTOS("DAUS").Total

            DiasA = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
            DiasA -= mANUALES("DAUS").AcumuladoMensual

            Dias = DiasP + DiasA

            If CONCEPTOS("PGR1").Total > 0 Then


                If PERIODO.IsMesFin Then

                    ' Month end: the base is the month's accumulated "PGR1" plus this period's.
                    ' When there are no paid days, the base is zero.
                    PGR1 = IIf(DiasP > 0, mANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total, 0)

                Else

                    ' Mid-month: the base is the previous and current "PGR1" averaged per paid day
                    ' and projected. For example, 0 plus 7500 over 15 days, projected to 30.4
                    ' days, gives 15200.
                    PGR1 = IIf(DiasP > 0, ((TRABAJADOR.PGR1_anterior + CONCEPTOS("PGR1").Total) / DiasP) * DIAS_PROYECTADOS, 0)

                End If


                ' A captured "PGR1" replaces both the stored total and the base, in Cap1, Cap2,
                ' Cap3 order. No projection or accumulation is applied to it.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then

                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    PGR1 = CONCEPTOS("PGR1").Total

                Else

                    If CONCEPTOS("PGR1").Cap2 <> 0 Then

                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                        PGR1 = CONCEPTOS("PGR1").Total

                    Else

                        If CONCEPTOS("PGR1").Cap3 <> 0 Then

                            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                            PGR1 = CONCEPTOS("PGR1").Total

                        End If

                    End If

                End If

                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                LimiteInferior = Tabla113.LimiteInferior
                CuotaFija = Tabla113.CuotaFija
                Porcentaje = Tabla113.Excedente / 100

                ' Table formula: the excess over the row's lower limit times its percentage, plus
                ' the fixed fee.
                Impuesto = ((PGR1 - LimiteInferior) * Porcentaje) + CuotaFija

                ' At month end, tax already withheld this month is subtracted. Mid-month, the
                ' projected tax is scaled back to paid days. For example, 1200 / 30.4 × 15 ≈
                ' 592.11.
                If PERIODO.IsMesFin Then
                    Impuesto -= mANUALES("IMP1").AcumuladoMensual
                Else
                    Impuesto = (Impuesto / DIAS_PROYECTADOS) * DiasP
                End If

                CONCEPTOS("IMP1").Total = Impuesto
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                End If


                CONCEPTOS("SUBS").Total = 0.0#


                ' The subsidy is the fixed fee of the table-115 row for the same base.
                Subsidio = Tabla115.CuotaFija

                ' At month end the subsidy already credited is subtracted, and the rest is
                ' prorated over the period's Dias. Mid-month it is prorated over DiasProyecta
                ' instead.
                If PERIODO.IsMesFin Then 'MES FIN
                    Subsidio -= mANUALES("CRED").AcumuladoMensual
                    Subsidio = Subsidio / PERIODO.Dias * DiasP
                Else
                    Subsidio = Subsidio / DIAS_PROYECTADOS * DiasP
                End If


                CONCEPTOS("CRED").Total = Subsidio
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                End If

            Else

                CONCEPTOS("IMP1").Total = 0.0#
                CONCEPTOS("SUBS").Total = 0.0#
                CONCEPTOS("CRED").Total = 0.0#

            End If

            ' The difference is split as in the table-based method. Here, captured overrides use
            ' only Cap1, and a captured "51A" is applied last, so it wins.
            Diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If (Diferencia > 0.0#) Then

                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0.0#

            ElseIf (Diferencia < 0.0#) Then

                CONCEPTOS("51").Total = 0.0#
                CONCEPTOS("51A").Total = Diferencia

            End If

            If (CONCEPTOS("51").Capturado) Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0.0#
            End If

            If (CONCEPTOS("51A").Capturado) Then
                CONCEPTOS("51").Total = 0.0#
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            End If
        Catch EX As Exception

            MessageBox.Show("d_51_ISR_ (" + TRABAJADOR.Clave.Trim() + "): " + EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes tax by projecting this period's "PGR1" over the periods left in the month and
    ''' adding the month-to-date accumulation. It subtracts tax and subsidy already applied this
    ''' month and spreads the remainder evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim PGR1 As Double
        Dim Impuesto As Double

        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Porcentaje As Double
        Dim Subsidio As Double

        Dim Tabla113 As CLS_TABLAS_IMPUESTOS
        Dim Tabla114 As CLS_TABLAS_IMPUESTOS
        Dim Tabla115 As CLS_TABLAS_IMPUESTOS

        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim SecuenciasRestantes As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Dim Diferencia As Double

        Try


            ' Remaining periods include the current one. For example, with 4 periods in the month
            ' and the current period 2, the count is 3. The count is never below 1, so it is
            ' always safe to divide by it.
            SecuenciasRestantes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            If SecuenciasRestantes <= 0 Then
                SecuenciasRestantes = 1
            End If

            ' A captured Cap1 becomes the monthly base directly, with no projection and no
            ' accumulation added.
            If CONCEPTOS("PGR1").Capturado Then

                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PGR1 = CONCEPTOS("PGR1").Total

            Else

                ' Example: 5000 × 3 + 4000 accumulated gives a base of 19000.
                PGR1 = (CONCEPTOS("PGR1").Total * SecuenciasRestantes) + mANUALES("PGR1").AcumuladoMensual

            End If

            ' The test uses the period total, not the projected base. A zero or negative current
            ' "PGR1" zeroes "IMP1", "CRED" and "SUBS".
            If CONCEPTOS("PGR1").Total > 0 Then

                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                If (CONCEPTOS("IMP1").Capturado) Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else

                    LimiteInferior = Tabla113.LimiteInferior
                    CuotaFija = Tabla113.CuotaFija
                    Porcentaje = Tabla113.Excedente / 100

                    Impuesto = ((PGR1 - LimiteInferior) * Porcentaje) + CuotaFija

                    ' Month-level tax minus tax already withheld. For example, 2000 − 400 = 1600,
                    ' which becomes 533.33 per period after the division below.
                    CONCEPTOS("IMP1").Total = Impuesto - mANUALES("IMP1").AcumuladoMensual

                End If


                If (CONCEPTOS("CRED").Capturado) Then

                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1

                Else

                    Subsidio = Tabla115.CuotaFija

                    CONCEPTOS("CRED").Total = Subsidio - mANUALES("CRED").AcumuladoMensual


                End If

                ' Captured "IMP1" and "CRED" values are divided by the remaining periods too,
                ' because this division runs after either branch.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / SecuenciasRestantes
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / SecuenciasRestantes

            Else

                CONCEPTOS("IMP1").Total = 0.0#
                CONCEPTOS("CRED").Total = 0.0#
                CONCEPTOS("SUBS").Total = 0.0#

            End If

            ' The positive or negative split into "51" or "51A" is the same as in the other d_51
            ' methods.
            Diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If (Diferencia > 0.0#) Then

                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0.0#

            ElseIf (Diferencia < 0.0#) Then

                CONCEPTOS("51").Total = 0.0#
                CONCEPTOS("51A").Total = Diferencia

            End If


            ' A captured "51" takes the first nonzero of Cap1, Cap2 and Cap3. The "51A" capture is
            ' checked afterwards and wins if both are set.
            If (CONCEPTOS("51").Capturado) Then


                If (CONCEPTOS("51").Cap1 <> 0) Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                Else

                    If (CONCEPTOS("51").Cap2 <> 0) Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    Else

                        If (CONCEPTOS("51").Cap3 <> 0) Then
                            CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                        End If

                    End If

                End If


                CONCEPTOS("51A").Total = 0.0#

            End If

            If (CONCEPTOS("51A").Capturado) Then


                If (CONCEPTOS("51A").Cap1 <> 0) Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                Else

                    If (CONCEPTOS("51A").Cap2 <> 0) Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    Else

                        If (CONCEPTOS("51A").Cap3 <> 0) Then
                            CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                        End If

                    End If

                End If

                CONCEPTOS("51").Total = 0.0#

            End If

        Catch EX As Exception

            MessageBox.Show("d_51_ISPT_Proyecta (" + TRABAJADOR.Clave.Trim() + "): " + EX.Message)

        End Try

    End Function


End Class
