' Payroll concept formulas that read and write entries of the period's concept collection by code.
' Several methods compute a perception and add it into PGR1, and the tax methods later read PGR1
' as their base, so the perception formulas must run before any d_51 method in the same
' calculation. Throughout, a concept marked Capturado, or with a nonzero Cap1, Cap2 or Cap3,
' replaces the computed amount. mANUALES supplies amounts already accumulated in the month
' (AcumuladoMensual), which lets month-end and projected calculations account for earlier periods.
' Errors are shown in a message box and swallowed, so any concepts written before the failure keep
' their values.
Option Strict Off
Option Explicit On

Imports Minetra.Logic

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region " Vales de despensa "
    ''' <summary>
    ''' Computes concept 45 from worked days, caps it at N times (15 plus the DPEND days), then
    ''' copies the result into 49 as its exempt part.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim I As Double
                ' N holds the daily base used for the cap, and W holds the rate applied to daily
                ' salary for categories other than "S".
                Dim N As Double
                Dim W As Double

                Dim DiasLaborados As Double
                ' Worked days are the DVIG, DVAC, SEPD and DPEND totals minus (DAUS minus DIASO).
                ' For example, 15 + 0 + 0 + 0 - (2 - 1) = 14.
                DiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasLaborados = DiasLaborados - (.Item("DAUS").Total - .Item("DIASO").Total)
                With mTRABAJADOR
                    ' A worker hired inside the period gets an inclusive day count from the hire
                    ' date to the period end, which replaces the concept-based count and ignores
                    ' absences. For example, a hire on the 10th in a period ending on the 15th
                    ' gives 6.
                    If .FechaIngreso >= mPERIODO.FechaInicial And .FechaIngreso <= mPERIODO.FechaFinal Then
                        DiasLaborados = DateDiff(DateInterval.Day, .FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If
                End With

                Dim DiasAcumulados As Double
                With mANUALES
                    ' The same day formula is applied to the month's accumulated values, so Dias
                    ' below covers the whole month so far and not just this period.
                    DiasAcumulados = .Item("DVIG").AcumuladoMensual +
                    .Item("DVAC").AcumuladoMensual +
                    .Item("SEPD").AcumuladoMensual +
                    .Item("DPEND").AcumuladoMensual
                    DiasAcumulados = DiasAcumulados - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                End With

                Dim Dias As Double
                ' Dias is used only by the month-end thresholds of company "002".
                Dias = DiasLaborados + DiasAcumulados

                Dim NumeroDiasMes As Integer
                With mPERIODO
                    NumeroDiasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                End With


                Dim Monto As Double
                With mTRABAJADOR
                    ' The UMA is chosen only when Aplica_Uma equals "SI" exactly, with no
                    ' trimming. IIf evaluates both parameter reads before choosing one.
                    N = IIf(.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                End With
                Dim UmbralMontoMaximo As Double
                ' This is the ceiling applied to every path below, including captured amounts. For
                ' example, with N = 100 and a DPEND total of 2, the cap is 1700.
                UmbralMontoMaximo = N * (15 + .Item("DPEND").Total)

                'ME ASEGURO DE QUE NO TENGA CAPTURA..
                Monto = 0
                ' A captured concept is never recalculated. If it is captured with Cap1 = 0, the
                ' amount stays 0 and the formula does not run.
                If .Item("45").Capturado = True Then
                    If .Item("45").Cap1 <> 0 Then
                        Monto = .Item("45").Cap1
                    Else
                        Monto = 0
                    End If
                Else

                    ' In category "S", only company "002" at month-end gets a fixed amount: 500
                    ' for factor type SPA with 21 or more days, and 530 for SNA with more than 21
                    ' days. Every other case leaves 0. At exactly 21 days, SPA qualifies but SNA
                    ' does not.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        'POR NOMINA
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And Dias >= 21 Then
                            Monto = 500
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And Dias > 21 Then
                            Monto = 530
                        End If

                    Else
                        ' For other categories the amount is daily salary × worked days ×
                        ' ValesDespensaCp. For example, 200 × 15 × 0.1 = 300.
                        W = gPARAMS02.ValesDespensaCp
                        Monto = mTRABAJADOR.SueldoDiario * DiasLaborados * W
                    End If

                End If

                If Monto > UmbralMontoMaximo Then Monto = UmbralMontoMaximo

                .Item("45").Total = Monto

                Dim ExcendenteTotal As Double

                'HE AGREGADO ESTA VALIDACION PARA PODER 
                'CONTROLAR LOS MONTOS DESDE LA ENTRADA DE DATOS 

                ExcendenteTotal = IIf(.Item("45").Total <= UmbralMontoMaximo, .Item("45").Total, UmbralMontoMaximo)
                ' Monto has already been capped, so the IIf result always equals the 45 total, and
                ' 49 receives that same amount.
                .Item("49").Total = ExcendenteTotal


                ' With 49 fully exempt and its exempt part equal to the 45 total, the taxable part
                ' of 45 works out to zero on every path.
                .Item("49").Exento = .Item("49").Total
                .Item("45").Gravado = .Item("45").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            ' The message includes the worker key. The exception is not rethrown, so the
            ' calculation continues with whatever totals were already set.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region " Complemento vales de despensa "
    ''' <summary>
    ''' Computes 45A, the complement, by prorating a captured monthly amount per company, branch and
    ''' category, or by the company "006" formula when nothing is captured. The result is added into
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' The reset means any company and category combination matched by no branch below
                ' ends with 45A at 0 rather than a stale value.
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim NumeroDiasMes As Integer
                With mPERIODO
                    NumeroDiasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                End With
                Dim DiasLaborados As Double
                ' Subtracting DAUS and then adding DIASO gives the same count as the expression in
                ' p_45_ValesDespensa.
                DiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasLaborados = DiasLaborados - .Item("DAUS").Total
                DiasLaborados = DiasLaborados + .Item("DIASO").Total

                Dim DiasAcumulados As Double
                With mANUALES
                    DiasAcumulados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    DiasAcumulados = DiasAcumulados - .Item("DAUS").AcumuladoMensual
                    DiasAcumulados = DiasAcumulados + .Item("DIASO").AcumuladoMensual
                End With

                Dim Dias As Double
                Dias = DiasLaborados + DiasAcumulados

                Dim SalarioMinimo As Double
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                Dim Monto As Double
                Monto = SalarioMinimo * DiasLaborados

                Monto = Math.Round(Monto, 0)
                ' A captured Cap1 is treated as a monthly amount. It is divided by 30 for category
                ' "C", or by the calendar days of the period's starting month otherwise, then
                ' multiplied by worked days. For example, Cap1 600 with 15 days gives 300 for "C",
                ' and about 290.32 in a 31-day month for other categories.
                If .Item("45A").Capturado = True Then

                    ' Companies "001", "004", "002" and "003", and company "005" with branch "005"
                    ' or "012", all share the same proration. Company "006" prorates only for
                    ' category "S". Other combinations keep 45A at 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasLaborados

                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / NumeroDiasMes) * DiasLaborados

                        End If
                    End If


                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasLaborados

                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / NumeroDiasMes) * DiasLaborados

                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasLaborados

                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / NumeroDiasMes) * DiasLaborados

                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasLaborados

                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / NumeroDiasMes) * DiasLaborados

                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / NumeroDiasMes) * DiasLaborados
                        End If
                    End If
                Else

                    ' Without a capture, only company "006" in category "C" gets an amount: 10% of
                    ' daily salary × worked days, capped at the rounded SalarioMinimoDf × worked
                    ' days. For example, salary 500 over 15 days gives 750, capped by 250 × 15 =
                    ' 3750, so it stays 750.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            SalarioMinimo = gPARAMS02.SalarioMinimoDf
                            Monto = SalarioMinimo * DiasLaborados
                            Monto = Math.Round(Monto, 0)
                            .Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * DiasLaborados
                            If .Item("45A").Total > Monto Then
                                .Item("45A").Total = Monto
                            End If
                        End If
                    End If


                End If

                ' PGR1 is not reset here, so each call adds 45A again. The method must run once
                ' per calculation and before the tax methods that read PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            ' Unlike p_45, this message omits the worker key.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Subsidio por incapacidad "
    ''' <summary>
    ''' Computes 46 only when the Subsidio_Incap parameter is nonzero; otherwise the concept is left
    ''' untouched. The first nonzero capture decides the formula: Cap1 as days at 40% of daily
    ''' salary, Cap2 as days at full daily salary, or Cap3 as a direct amount. For example, salary
    ''' 300 with Cap1 = 5 gives 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' A parameter value of 1 makes 46 fully taxable, and any other nonzero value
                    ' makes it fully exempt. This amount is not added to PGR1.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " [Ajuste Sueldos Netos] "
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the 50 total. If all three are zero, Total
    ''' keeps its previous value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim factor As Double

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' 50 adds into the PGR1 tax base as fully taxable, so this call must precede the
                ' d_51 methods and run only once.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_50: the first nonzero capture becomes the 56B total, which is
    ''' added to PGR1 as fully taxable. With no capture, the previous total is re-added.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#Region " REGLAMENTO 1991 "
    ''' <summary>
    ''' Computes 51B as the extra tax that amounts of 08A, 31 and 31A cause when added to a monthly
    ''' salary. Only concepts whose Reglamento is 86 are counted.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' TablaIspt holds the tax on the salary alone as a fixed reference. TablaIspt_xxx is
        ' recalculated for each concept and read immediately, so reusing it is fine only while
        ' each result is consumed before the next call.
        Dim TablaIspt As CLS_IMPUESTOS
        Dim TablaIspt_xxx As CLS_IMPUESTOS
        Dim TablaIspt_Proyectado As CLS_IMPUESTOS

        TablaIspt = New CLS_IMPUESTOS
        TablaIspt_xxx = New CLS_IMPUESTOS
        TablaIspt_Proyectado = New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                Dim SueldoIntegrado As Double

                Dim NumeroDiasMes As Integer
                NumeroDiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                ' The monthly salary is always daily salary × 30, regardless of the days in the
                ' month.
                SueldoIntegrado = mTRABAJADOR.SueldoDiario * 30

                Dim ISPT, ISPT_Proyectado As Double
                ISPT = 0
                ISPT_Proyectado = 0

                ' TablaIspt.ISPT after this call is the baseline that every marginal difference
                ' below subtracts.
                TablaIspt.CalculoReglamento113_(SueldoIntegrado)

                ' A captured 51B takes Cap1 and skips every concept computation.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    'del mes
                    If .Item("08A").Reglamento = 86 Then

                        ' Dias = Monto / 365 × 30.4 spreads the amount into a monthly share. Since
                        ' DR = ImpuestoP / Dias and ISPT = Monto × DR, the result simplifies to
                        ' ImpuestoP × 365 / 30.4, about 12 times the monthly marginal tax. For
                        ' example, Monto 3650 gives Dias 304; an extra tax of 30.4 gives DR 0.1
                        ' and ISPT 365.
                        Dim Monto As Double
                        Dim Dias As Double

                        Monto = .Item("08A").Total

                        Dias = Monto / 365 * 30.4

                        Dim Sueldo As Double
                        Sueldo = (SueldoIntegrado + Dias)

                        TablaIspt_xxx.CalculoReglamento113_(Sueldo)
                        Dim ImpuestoP As Double
                        ImpuestoP = 0
                        ImpuestoP = (TablaIspt_xxx.ISPT - TablaIspt.ISPT)
                        Dim DR As Double
                        DR = 0
                        ' Dias is zero only when Monto is zero, and the guard keeps that case at 0
                        ' instead of dividing by zero.
                        If Dias <> 0 Then
                            DR = ImpuestoP / Dias
                            ISPT = Monto * DR
                        Else
                            ISPT = 0
                        End If
                    Else
                        ISPT = 0
                    End If

                    ' For 31, only the part above EX31 is taxed. Its result accumulates in
                    ' ISPT_Proyectado rather than ISPT.
                    If .Item("31").Reglamento = 86 Then

                        Dim Monto As Double
                        Dim Dias As Double

                        Monto = .Item("31").Total - .Item("EX31").Total
                        Dias = Monto / 365 * 30.4

                        Dim Sueldo As Double
                        Sueldo = (SueldoIntegrado + Dias)

                        TablaIspt_xxx.CalculoReglamento113_(Sueldo)
                        Dim ImpuestoP As Double
                        ImpuestoP = 0
                        ImpuestoP = (TablaIspt_xxx.ISPT - TablaIspt.ISPT)
                        Dim DR As Double
                        DR = 0
                        If Dias <> 0 Then
                            DR = ImpuestoP / Dias
                            ISPT_Proyectado = ISPT_Proyectado + (Monto * DR)
                        Else
                            ISPT_Proyectado = ISPT_Proyectado + 0
                        End If
                    Else
                        ISPT_Proyectado = ISPT_Proyectado + 0
                    End If
                    ' 31A uses its full total and adds to the same projected sum as 31.
                    If .Item("31A").Reglamento = 86 Then

                        Dim Monto As Double
                        Dim Dias As Double

                        Monto = .Item("31A").Total
                        Dias = Monto / 365 * 30.4

                        Dim Sueldo As Double
                        Sueldo = (SueldoIntegrado + Dias)

                        TablaIspt_xxx.CalculoReglamento113_(Sueldo)
                        Dim ImpuestoP As Double
                        ImpuestoP = 0
                        ImpuestoP = (TablaIspt_xxx.ISPT - TablaIspt.ISPT)
                        Dim DR As Double
                        DR = 0
                        If Dias <> 0 Then
                            DR = ImpuestoP / Dias
                            ISPT_Proyectado = ISPT_Proyectado + (Monto * DR)
                        Else
                            ISPT_Proyectado = ISPT_Proyectado + 0
                        End If
                    Else
                        ISPT_Proyectado = ISPT_Proyectado + 0
                    End If

                    'del mes y proyectado
                    .Item("51B").Total = ISPT_Proyectado + ISPT
                    ' The month and projected parts are summed, and a negative sum, which arises
                    ' from a negative marginal tax or amount, is clamped to 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Impuesto Sobre La Renta "
    ''' <summary>
    ''' Computes ISR and the salary credit straight from PGR1, using the tax table named by the
    ''' period, then splits the net into 51 (payable) or 51A (negative net).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim gPERCEPCIONES, CREDITO_AL_SALARIO, ISR, ISR_SUJETO_A_SUBSIDIO As Double

            With mCONCEPTOS

                gPERCEPCIONES = .Item("PGR1").Total
                ISR = 0
                CREDITO_AL_SALARIO = 0
                ' When perceptions are zero or negative, both ISR and the credit are 0.
                If (gPERCEPCIONES > 0) Then
                    ISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, gPERCEPCIONES)
                    CREDITO_AL_SALARIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, gPERCEPCIONES)
                End If

                .Item("IMP1").Total = ISR
                .Item("CRED").Total = CREDITO_AL_SALARIO

                ' A positive net goes to 51 and a negative one to 51A, keeping its sign. A net of
                ' exactly zero leaves both 51 and 51A with their earlier values.
                ISR_SUJETO_A_SUBSIDIO = .Item("IMP1").Total - .Item("CRED").Total

                If (ISR_SUJETO_A_SUBSIDIO > 0) Then
                    .Item("51").Total = ISR_SUJETO_A_SUBSIDIO
                    .Item("51A").Total = 0
                ElseIf (ISR_SUJETO_A_SUBSIDIO < 0) Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_SUJETO_A_SUBSIDIO
                End If

                ' Capturing 51 zeroes 51A and takes its first nonzero Cap. If all Caps are zero,
                ' 51 keeps the computed value.
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' The 51A check runs last, so if both are captured, 51A wins and 51 is zeroed.
                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1, CRED and then 51/51A from PGR1. At month-end it taxes the accumulated monthly
    ''' base and subtracts tax already withheld; in other periods it projects the base to
    ''' DiasProyecta days and prorates back to worked days. These day counts include DIASC and
    ''' exclude DIASO.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Base, SueldoImponible, ISR, CuotaFija, ISR_SUJETO_A_SUBSIDIO, CREDITO_AL_SALARIO As Double
            Dim PERCEPCION_NORMAL, subsid As Double
            Dim DiasLaborados, DiasAcumulados, TotalDias, DiasProyecta As Double

            Dim gTABla_ISR As System.Data.DataTable
            Dim TabISPT As CLS_TABLAS_IMPUESTOS
            Dim TabISPT2 As CLS_TABLAS_IMPUESTOS
            Dim TabISPT3 As CLS_TABLAS_IMPUESTOS
            Dim FACT_Proyecta As Double
            With mCONCEPTOS
                DiasProyecta = gPARAMS02.DiasProyecta
                DiasLaborados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasLaborados = DiasLaborados - .Item("DAUS").Total
                DiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                DiasAcumulados = DiasAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                TotalDias = DiasLaborados + DiasAcumulados

                If .Item("PGR1").Total > 0 Then
                    ' At month-end the base is accumulated PGR1 plus this period's PGR1. Otherwise
                    ' it is (PGR1_anterior + current PGR1) / worked days × DiasProyecta; for
                    ' example, (0 + 5000) / 15 × 30 = 10000. IIf evaluates both branches, so the
                    ' division runs even with zero days; as a Double it yields Infinity or NaN
                    ' rather than throwing, and 0 is returned.
                    If mPERIODO.IsMesFin = True Then
                        Base = IIf(DiasLaborados > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        Base = IIf(DiasLaborados > 0, (((mTRABAJADOR.PGR1_anterior) + .Item("PGR1").Total) / DiasLaborados) * DiasProyecta, 0)
                    End If
                    ' A captured PGR1 replaces both the PGR1 total and the base directly, skipping
                    ' the projection, but the month-end subtraction or proration below still
                    ' applies to it.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Base = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        Base = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        Base = .Item("PGR1").Total
                    End If


                    ' Each table row is selected by the base. Only the 113 row (tax) and the 115
                    ' row (credit) are read below.
                    TabISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                    TabISPT2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                    TabISPT3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)

                    Dim baseInferior As Double

                    CuotaFija = TabISPT.CuotaFija
                    FACT_Proyecta = TabISPT.Excedente / 100 'fACTOR proyectado
                    baseInferior = TabISPT.LimiteInferior
                    ' Tax = (base - LimiteInferior) × Excedente / 100 + CuotaFija. For example,
                    ' base 10000, limit 8000, 20% and fixed fee 1000 give 1400.
                    ISR = (Base - baseInferior) * FACT_Proyecta + CuotaFija
                    ' At month-end, tax already accumulated in the month is subtracted. Otherwise
                    ' the projected tax is scaled to worked days; for example, 1400 / 30 × 15 =
                    ' 700.
                    If mPERIODO.IsMesFin = True Then
                        ISR = ISR - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ISR = ISR / DiasProyecta * DiasLaborados
                    End If
                    .Item("IMP1").Total = ISR
                    ' A captured Cap1 replaces the computed IMP1 even if Cap1 is zero.
                    If .Item("IMP1").Capturado = True Then .Item("IMP1").Total = .Item("IMP1").Cap1
                    .Item("SUBS").Total = 0
                    ' The credit is the CuotaFija of the 115 row, adjusted the same way as the
                    ' tax: minus the accumulated credit at month-end, or prorated to worked days
                    ' otherwise.
                    CuotaFija = TabISPT3.CuotaFija
                    If mPERIODO.IsMesFin = True Then
                        CuotaFija = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        CuotaFija = CuotaFija / DiasProyecta * DiasLaborados
                    End If
                    Dim bse As Double
                    .Item("CRED").Total = CuotaFija
                    If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                ' The sign split matches d_51_ISPT_SegunTabla, including leaving 51 and 51A
                ' unchanged when the net is exactly zero.
                ISR_SUJETO_A_SUBSIDIO = .Item("IMP1").Total - .Item("CRED").Total


                If (ISR_SUJETO_A_SUBSIDIO > 0) Then
                    .Item("51").Total = ISR_SUJETO_A_SUBSIDIO
                    .Item("51A").Total = 0
                ElseIf (ISR_SUJETO_A_SUBSIDIO < 0) Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_SUJETO_A_SUBSIDIO
                End If

                ' Here captures use only Cap1, even when it is zero. 51A is checked last, so it
                ' wins if both are captured.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            ' The message label differs from the method name, so search for it by this text.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income from the current PGR1 times the pay sequences left, plus
    ''' the monthly accumulation. It computes monthly tax and credit minus what was already
    ''' accumulated, then divides the remainder evenly across the sequences still to pay.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Base, ISR, CuotaFija, ISR_SUJETO_A_SUBSIDIO As Double

            Dim TabISPT As CLS_TABLAS_IMPUESTOS
            Dim TabISPT2 As CLS_TABLAS_IMPUESTOS
            Dim TabISPT3 As CLS_TABLAS_IMPUESTOS
            Dim FACT_Proyecta As Double
            With mCONCEPTOS

                Dim secuenciasRestantes As Integer
                ' The count includes the current sequence; for example, with 4 sequences in the
                ' month and the current being 3, 2 remain. Forcing at least 1 keeps the divisions
                ' below from dividing by zero or changing sign.
                secuenciasRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                If secuenciasRestantes <= 0 Then secuenciasRestantes = 1

                ' A captured PGR1 supplies the whole monthly base directly. Otherwise the base is,
                ' for example, 5000 × 2 + 10000 accumulated = 20000.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Base = .Item("PGR1").Total
                Else
                    Base = (.Item("PGR1").Total * secuenciasRestantes) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' The test uses the PGR1 total after any capture, so a captured zero takes the
                ' zeroing branch.
                If .Item("PGR1").Total > 0 Then
                    TabISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                    TabISPT2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                    TabISPT3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        Dim baseInferior As Double
                        CuotaFija = TabISPT.CuotaFija
                        FACT_Proyecta = TabISPT.Excedente / 100 'fACTOR proyectado
                        baseInferior = TabISPT.LimiteInferior
                        ISR = (Base - baseInferior) * FACT_Proyecta + CuotaFija
                        ' Tax already accumulated in the month is subtracted, leaving what the
                        ' remaining sequences must withhold.
                        .Item("IMP1").Total = ISR - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Dim bse As Double
                        bse = TabISPT3.CuotaFija
                        ' The credit is the 115 row's CuotaFija minus the credit already
                        ' accumulated in the month.
                        .Item("CRED").Total = bse - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' The division applies to captured IMP1 and CRED too, so a captured value is
                    ' read as the amount for all remaining sequences. For example, 600 with 2
                    ' sequences left gives 300.
                    .Item("IMP1").Total = .Item("IMP1").Total / secuenciasRestantes
                    .Item("CRED").Total = .Item("CRED").Total / secuenciasRestantes
                Else
                    .Item("IMP1").Total = 0

                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ISR_SUJETO_A_SUBSIDIO = .Item("IMP1").Total - .Item("CRED").Total

                If (ISR_SUJETO_A_SUBSIDIO > 0) Then
                    .Item("51").Total = ISR_SUJETO_A_SUBSIDIO
                    .Item("51A").Total = 0
                ElseIf (ISR_SUJETO_A_SUBSIDIO < 0) Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_SUJETO_A_SUBSIDIO
                End If

                ' The first nonzero Cap becomes 51 and 51A is cleared. If all Caps are zero, the
                ' computed 51 stays.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                ' Checked after 51, so when both are captured, 51A's value stands and 51 ends at
                ' 0.
                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
