' Computes a worker's withholding-tax payroll concepts for one period and writes them in place
' into the concept collection passed in, so each method's result is the Total it leaves on
' concepts such as IMP1, CRED, SUBS, SUBN and 51 through 51F. The tax figures come from the
' bracket tables returned by CLS_TABLAS_IMPUESTOS (113 for tax, 114 for subsidy, 115 for credit)
' or from CLS_IMPUESTOS.CalculoReglamento113_, applied to monthly-scaled income. The methods read
' totals already present in the collection (PGR1, PGR3, DNOM, DPEND, DVIG, SEPD, DVAC, 21, 30,
' EX21, EX30), so those must be filled before these run. Captured amounts (Cap1, Cap2, Cap3)
' replace computed Totals, and any exception is shown in a message box and swallowed, which can
' leave the collection partly updated.
#Region "Imports"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_CALCULO_COMMON
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CURP
Imports System.Runtime.InteropServices
Imports LORVAVEX.CLS_CONSULTA
Imports LORVAVEX.ESPIRIT.CALCULOS.ExcelClass
Imports LORVAVEX.PROCNASA.CFDI
#End Region

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region "Funciones"

    ''' <summary>
    ''' Spreads the monthly tax over the month's periods: it taxes a projected month (income so far
    ''' plus daily salary for the periods still to come) and, before month end, charges this period
    ''' the difference between that tax and the tax on actual income so far. At month end it charges
    ''' the projected tax minus what was already withheld. The net then goes to 51 when positive or
    ''' to 51A when negative. mANUALES supplies the month-to-date accumulations, and the ! syntax
    ''' looks concepts up by key like CON("DVIG").
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim trab As CLS_TRABAJADORc = mTRABAJADOR

            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim MtrabajadorConceptoManual As CLS_COLLECTION_CONCEPTOS = mANUALES
            '2019-01-03

            Dim contador As Integer = CInt(mPERIODO2.SecuenciasMes) - CInt(mPERIODO2.SecuenciaActual) + 1 'semana a semana ...01 ...para semanal ...1/2 quincenal 30/5 mensual
            Dim CalcularIsptDollar As Boolean
            ' Days in this period from the three day concepts. CInt rounds to the nearest integer,
            ' with halves going to the even number.
            Dim acumPeriodo As Integer = CInt(CON!DVIG.Total + CON!SEPD.Total + CON!DVAC.Total)
            Dim acum As Integer = CInt(acumPeriodo + MtrabajadorConceptoManual!DVIG.AcumuladoMensual + MtrabajadorConceptoManual!SEPD.AcumuladoMensual + MtrabajadorConceptoManual!DVAC.AcumuladoMensual)
            ' Days already accumulated this month before the current period; zero means the worker
            ' has no earlier periods in the month.
            Dim AcumAnt As Integer = CInt(MtrabajadorConceptoManual!DVIG.AcumuladoMensual + MtrabajadorConceptoManual!SEPD.AcumuladoMensual + MtrabajadorConceptoManual!DVAC.AcumuladoMensual)

            ' The remaining-period count is SecuenciasMes minus SecuenciaActual plus 1, so the
            ' current period is included. It is clamped to 1 when the current sequence runs past
            ' the month's count.
            If contador <= 0 Then
                contador = 1
            End If

            ' Any category other than SEMANAL is treated as a 15-day period.
            Dim NumDiasSemana As Integer = CInt(IIf(mPERIODO2.Categoria = "SEMANAL", 7, 15))
            ' Example: quincenal with SecuenciasMes 2 at sequence 1 gives contador 2 and 30 days
            ' to project. At month end nothing is projected, so the projected and actual amounts
            ' become equal.
            Dim DiasProcesarPeriodo As Integer = CInt(IIf(mPERIODO2.IsMesFin = True, 0, contador * NumDiasSemana))
            ' Length of the full month in days, e.g. 4 weekly periods give 28 and 2 quincenas give
            ' 30; it is the divisor for the proration below.
            Dim DiasMesCompleto As Integer = CInt(mPERIODO2.SecuenciasMes * NumDiasSemana)
            ' The month's income so far (this period plus the month-to-date PGR1) plus daily
            ' salary for the days still to be paid.
            Dim AcumuladoProbables As Double = CON!PGR1.Total + MtrabajadorConceptoManual!PGR1.AcumuladoMensual + trab.SueldoDiario * DiasProcesarPeriodo
            Dim AcumuladoReales As Double = CON!PGR1.Total + MtrabajadorConceptoManual!PGR1.AcumuladoMensual
            Dim ValorIsptAcumAnt As Double
            CalcularIsptDollar = False
            ' Tax is only computed when this period has income in PGR1; otherwise IMP1, CRED and
            ' SUBS are zeroed in the Else branch.
            If CON!PGR1.Total > 0 Then
                Dim TablaImpuestos1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumuladoProbables)
                Dim TablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumuladoProbables)
                Dim TablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumuladoProbables)
                Dim LimiteInferior As Double = TablaImpuestos1.LimiteInferior
                Dim CuotaFija As Double = TablaImpuestos1.CuotaFija
                Dim Excedente As Double = TablaImpuestos1.Excedente / 100
                ' Bracket formula: the excess over the lower limit times the rate (the table gives
                ' a percentage), plus the fixed fee. Example: income 10000, limit 8000, rate 20,
                ' fee 500 gives 2000 × 0.2 + 500 = 900.
                Dim CalculoImptToProbables As Double = (AcumuladoProbables - LimiteInferior) * Excedente + CuotaFija
                Dim CalculoCreditoProbables As Double = TablaImpuestos3.CuotaFija
                Dim ValorImpt As Double = CalculoImptToProbables - CalculoCreditoProbables
                Dim ValorImptAcumulado As Double = MtrabajadorConceptoManual!IMP1.AcumuladoMensual - MtrabajadorConceptoManual!CRED.AcumuladoMensual

                ' Records whether the projected month owes tax after the credit. The month-end
                ' branch for a negative net uses it to decide whether earlier withholdings are
                ' subtracted.
                If ValorImpt > 0 Then
                    CalcularIsptDollar = True
                End If

                ' Mid-month, this period carries the tax (and credit) on the income still
                ' expected. It is projected tax minus tax on the income actually earned to date.
                If mPERIODO2.IsMesFin = False Then
                    TablaImpuestos1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumuladoReales)
                    TablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumuladoReales)
                    TablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumuladoReales)
                    LimiteInferior = TablaImpuestos1.LimiteInferior
                    CuotaFija = TablaImpuestos1.CuotaFija
                    Excedente = TablaImpuestos1.Excedente / 100
                    Dim CalculoImptToReales As Double = (AcumuladoReales - LimiteInferior) * Excedente + CuotaFija
                    Dim CalculoCreditoReales As Double = TablaImpuestos3.CuotaFija
                    ValorIsptAcumAnt = CalculoImptToProbables - CalculoImptToReales
                    CON!IMP1.Total = ValorIsptAcumAnt
                    CON!CRED.Total = CalculoCreditoProbables - CalculoCreditoReales

                Else
                    ' At month end the projected and actual amounts coincide, so the period gets
                    ' the full-month tax and credit minus what was already accumulated in the
                    ' month.
                    CON!IMP1.Total = CalculoImptToProbables - MtrabajadorConceptoManual!IMP1.AcumuladoMensual
                    CON!CRED.Total = CalculoCreditoProbables - MtrabajadorConceptoManual!CRED.AcumuladoMensual

                End If

                CON!SUBS.Total = 0

                ' Only IMP1 checks the Capturado flag; the first non-zero capture field wins.
                If CON!IMP1.Capturado = True Then
                    If CON!IMP1.Cap1 <> 0 Then
                        CON!IMP1.Total = CON!IMP1.Cap1
                    ElseIf CON!IMP1.Cap2 <> 0 Then
                        CON!IMP1.Total = CON!IMP1.Cap2
                    ElseIf CON!IMP1.Cap3 <> 0 Then
                        CON!IMP1.Total = CON!IMP1.Cap3
                    End If
                End If

                ' CRED is overridden by any non-zero capture field without checking Capturado.
                If CON!CRED.Cap1 <> 0 Then
                    CON!CRED.Total = CON!CRED.Cap1
                ElseIf CON!CRED.Cap2 <> 0 Then
                    CON!CRED.Total = CON!CRED.Cap2
                ElseIf CON!CRED.Cap3 <> 0 Then
                    CON!CRED.Total = CON!CRED.Cap3
                End If

            Else
                ' With no income in PGR1 this period, the period carries no tax, credit or
                ' subsidy.
                CON!IMP1.Total = 0
                CON!CRED.Total = 0
                CON!SUBS.Total = 0
            End If

            'Sin historia salarial
            If AcumAnt = 0 Then
                ' Scales the month's figures by the share of the month worked in this period.
                ' Example: IMP1 600, DiasMesCompleto 30, acumPeriodo 15 gives 300. Captured values
                ' from above are scaled too, until the Cap1 reassignments at the end.
                CON!IMP1.Total = (CON!IMP1.Total / DiasMesCompleto) * acumPeriodo
                CON!CRED.Total = (CON!CRED.Total / DiasMesCompleto) * acumPeriodo
            End If

            ' Net monthly tax; its sign decides between concept 51 and 51A.
            Dim ISPT_Mensual As Double = CON!IMP1.Total - CON!CRED.Total

            '2017-01-31 Se sigue calculando mensual (2016-08-09)
            'Quincena1.- Se calcula la proporci¢n
            'Quincena2.- Se calcula robando quincena 1 lo que falta de los d¡as corridos del mes
            If ISPT_Mensual > 0 Then

                ' Only the month-end period is adjusted; mid-month the difference computed above
                ' is used as is.
                If mPERIODO2.IsMesFin = True Then
                    '2018-08-23 Metodo 2 solo para los trabajadores de la Union de Credito
                    If mPERIODO2.TipoNomina.ToString.Trim <> "6" Then
                        ' When both 51 and 51A already have month accumulations, the net is kept;
                        ' otherwise the 51A accumulation is subtracted. For TipoNomina 6 the net
                        ' is prorated by days instead.
                        If MtrabajadorConceptoManual("51").AcumuladoMensual <> 0 And MtrabajadorConceptoManual("51A").AcumuladoMensual <> 0 Then
                            ISPT_Mensual = ISPT_Mensual
                        Else
                            ISPT_Mensual = ISPT_Mensual - (MtrabajadorConceptoManual("51A").AcumuladoMensual)
                        End If
                    Else
                        'Calculo mensual
                        ISPT_Mensual = (ISPT_Mensual / DiasMesCompleto) * acumPeriodo
                    End If
                End If

                ' Positive net goes to 51, and 51A is cleared so only one of the pair carries a
                ' value.
                CON("51").Total = ISPT_Mensual
                CON("51A").Total = 0
            Else
                ' A net of exactly zero falls through both branches, so 51 and 51A keep whatever
                ' Totals they already had.
                If ISPT_Mensual < 0 Then
                    If mPERIODO2.IsMesFin = True Then
                        ' When the projected month owed tax, the negative net is kept as is (or
                        ' only prorated for TipoNomina 6). Otherwise the 51 month accumulation is
                        ' subtracted first.
                        If CalcularIsptDollar = True Then
                            '2018-08-23 Metodo 2 solo para los trabajadores de la Union de Credito
                            If mPERIODO2.TipoNomina.ToString.Trim <> "6" Then
                                ISPT_Mensual = ISPT_Mensual
                            Else
                                'Calculo mensual
                                ISPT_Mensual = (ISPT_Mensual / DiasMesCompleto) * acumPeriodo
                            End If
                        Else
                            '2018-08-23 Metodo 2 solo para los trabajadores de la Union de Credito
                            If mPERIODO2.TipoNomina.ToString.Trim <> "6" Then
                                ' Same rule as the positive case, but subtracting the accumulated
                                ' 51 instead of 51A.
                                If MtrabajadorConceptoManual("51").AcumuladoMensual <> 0 And MtrabajadorConceptoManual("51A").AcumuladoMensual <> 0 Then
                                    ISPT_Mensual = ISPT_Mensual
                                Else
                                    ISPT_Mensual = ISPT_Mensual - (MtrabajadorConceptoManual("51").AcumuladoMensual)
                                End If
                            Else
                                'Calculo mensual
                                ISPT_Mensual = ISPT_Mensual - (MtrabajadorConceptoManual("51").AcumuladoMensual)
                                ISPT_Mensual = (ISPT_Mensual / DiasMesCompleto) * acumPeriodo
                            End If

                        End If
                    End If

                    ' 51A receives the negative net itself, not its absolute value.
                    CON("51").Total = 0
                    CON("51A").Total = ISPT_Mensual
                End If
            End If


            ' A captured 51 replaces the computed value and clears 51A.
            If CON("51").Capturado = True Then
                If CON("51").Cap1 <> 0 Then
                    CON("51").Total = CON("51").Cap1
                ElseIf CON("51").Cap2 <> 0 Then
                    CON("51").Total = CON("51").Cap2
                ElseIf CON("51").Cap3 <> 0 Then
                    CON("51").Total = CON("51").Cap3
                End If
                CON("51A").Total = 0
            End If

            ' This runs after the 51 override, so if both are captured, 51A wins and 51 ends at
            ' zero.
            If CON("51A").Capturado = True Then
                If CON("51A").Cap1 <> 0 Then
                    CON("51A").Total = CON("51A").Cap1
                ElseIf CON("51A").Cap2 <> 0 Then
                    CON("51A").Total = CON("51A").Cap2
                ElseIf CON("51A").Cap3 <> 0 Then
                    CON("51A").Total = CON("51A").Cap3
                End If
                CON("51").Total = 0
            End If


            ' These final reassignments use Cap1 only, even when it is zero, and undo the
            ' proration above. 51 and 51A were already derived from the earlier IMP1 and CRED, so
            ' they do not change here.
            If CON!IMP1.Capturado = True Then
                CON!IMP1.Total = CON!IMP1.Cap1
            End If


            If CON!CRED.Capturado = True Then
                CON!CRED.Total = CON!CRED.Cap1
            End If

        Catch ex As Exception
            ' The worker's Clave identifies the failing worker in the message; Totals written
            ' before the error stay as they are.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects this period's income to a 30.4166-day month, applies the tax (113), subsidy (114)
    ''' and credit (115) tables, and scales each monthly result back to the period's paid days. It
    ''' then splits the net between 51 (positive) and 51A (zero or negative).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim MtrabajadorConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim ISPT As Double

            Dim DiasProyecto As Double
            Dim AcumuladoPeriodo As Double
            Dim PISR_Mensual As Double
            DiasProyecto = gPARAMS02.DiasProyecta
            ' The parameter value read just above is overwritten, so the projection always uses
            ' 30.4166 days.
            DiasProyecto = 30.4166

            ' Paid days this period. Every projection divides by it, so with zero days the
            ' projected income is taken as zero.
            AcumuladoPeriodo = MtrabajadorConcepto!DNOM.Total + MtrabajadorConcepto!DPEND.Total

            '3.- Proyectamos a 30.4167
            'Me aseguro que los dias de pago sean iguales a los dias proyectantes
            ISPT = (MtrabajadorConcepto!PGR1.Total) / AcumuladoPeriodo * DiasProyecto
            ' A non-zero capture in PGR1 replaces the income and recomputes the projection without
            ' checking Capturado. Example: PGR1 3000 over 15 days gives 200 a day, and 200 ×
            ' 30.4166 = 6083.32 monthly.
            If MtrabajadorConcepto!PGR1.Cap1 <> 0 Then
                MtrabajadorConcepto!PGR1.Total = MtrabajadorConcepto!PGR1.Cap1
                ISPT = (MtrabajadorConcepto!PGR1.Total) / AcumuladoPeriodo * DiasProyecto

            ElseIf MtrabajadorConcepto!PGR1.Cap2 <> 0 Then
                MtrabajadorConcepto!PGR1.Total = MtrabajadorConcepto!PGR1.Cap2
                ISPT = (MtrabajadorConcepto!PGR1.Total) / AcumuladoPeriodo * DiasProyecto

            ElseIf MtrabajadorConcepto!PGR1.Cap3 <> 0 Then
                MtrabajadorConcepto!PGR1.Total = MtrabajadorConcepto!PGR1.Cap3
                ISPT = (MtrabajadorConcepto!PGR1.Total) / AcumuladoPeriodo * DiasProyecto

            End If

            ' Double division by zero yields Infinity or NaN rather than an exception, so this
            ' reset is what keeps zero paid days from flowing into the table lookups.
            If AcumuladoPeriodo = 0 Then
                ISPT = 0
            End If

            ' All three tables are looked up with the projected monthly income, not the period
            ' income.
            Dim TablaImpuestos1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT)
            Dim TablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT)
            Dim TablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT)

            Dim LimiteInferior As Double = TablaImpuestos1.LimiteInferior
            Dim CuotaFija As Double = TablaImpuestos1.CuotaFija
            Dim Excedente As Double = TablaImpuestos1.Excedente / 100

            'Calculo del ISPT para el d¡a de Proyecci¢n
            PISR_Mensual = (ISPT - LimiteInferior) * Excedente + CuotaFija

            'El PISR del trabajador es resultado de la formula de proyecci¢n...
            MtrabajadorConcepto!IMP1.Total = PISR_Mensual / DiasProyecto * AcumuladoPeriodo
            If MtrabajadorConcepto!IMP1.Capturado = True Then
                If MtrabajadorConcepto!IMP1.Cap1 <> 0 Then
                    MtrabajadorConcepto!IMP1.Total = MtrabajadorConcepto!IMP1.Cap1
                ElseIf MtrabajadorConcepto!IMP1.Cap2 <> 0 Then
                    MtrabajadorConcepto!IMP1.Total = MtrabajadorConcepto!IMP1.Cap2
                ElseIf MtrabajadorConcepto!IMP1.Cap3 <> 0 Then
                    MtrabajadorConcepto!IMP1.Total = MtrabajadorConcepto!IMP1.Cap3
                End If
            End If

            'Calculo del Subsidio
            LimiteInferior = TablaImpuestos2.LimiteInferior
            ' The subsidy uses table 114's lower limit and fee but still multiplies by table 113's
            ' rate (Excedente) as well as its own rate.
            Dim SubsidioCuotaFija As Double = TablaImpuestos2.CuotaFija
            Dim SubsidioTasaExcedente As Double = TablaImpuestos2.Excedente / 100

            Dim SUBSIDIO As Double
            Dim SUBSIDIO_NO_ACREDITABLE As Double
            ' FactorSubcidio splits the full subsidy. SUBS gets the factored part, and SUBN gets
            ' the remainder: with a base of 100 and a factor of 0.8, SUBS gets 80 and SUBN gets 20
            ' before day scaling.
            SUBSIDIO = (((ISPT - LimiteInferior) * Excedente * SubsidioTasaExcedente + SubsidioCuotaFija) * gPARAMS02.FactorSubcidio)
            MtrabajadorConcepto!SUBS.Total = SUBSIDIO / DiasProyecto * AcumuladoPeriodo
            MtrabajadorConcepto!SUBN.Total = ((ISPT - LimiteInferior) * Excedente * SubsidioTasaExcedente + SubsidioCuotaFija - SUBSIDIO) / DiasProyecto * AcumuladoPeriodo

            '5.- Cr‚dito Salario
            Dim CreditoAcreditable As Double = TablaImpuestos3.CuotaFija
            ' Monthly credit from table 115, prorated to paid days; any non-zero capture field
            ' replaces it without checking Capturado.
            MtrabajadorConcepto!CRED.Total = CreditoAcreditable / DiasProyecto * AcumuladoPeriodo
            If MtrabajadorConcepto!CRED.Cap1 <> 0 Then
                MtrabajadorConcepto!CRED.Total = MtrabajadorConcepto!CRED.Cap1
            ElseIf MtrabajadorConcepto!CRED.Cap2 <> 0 Then
                MtrabajadorConcepto!CRED.Total = MtrabajadorConcepto!CRED.Cap2
            ElseIf MtrabajadorConcepto!CRED.Cap3 <> 0 Then
                MtrabajadorConcepto!CRED.Total = MtrabajadorConcepto!CRED.Cap3
            End If

            ' IMP1 here may be a captured value, while SUBS is always the computed one.
            Dim PISR_NETO_PERIODO As Double = MtrabajadorConcepto!IMP1.Total - (MtrabajadorConcepto!SUBS.Total + MtrabajadorConcepto!CRED.Total)

            ' Zero or negative nets go to 51A, so 51A can hold 0 or a negative amount.
            If PISR_NETO_PERIODO > 0 Then
                MtrabajadorConcepto("51").Total = PISR_NETO_PERIODO
                MtrabajadorConcepto("51A").Total = 0
            Else
                MtrabajadorConcepto("51").Total = 0
                MtrabajadorConcepto("51A").Total = PISR_NETO_PERIODO
            End If

            ' Unlike the proportional method, a capture on 51 or 51A here does not clear the other
            ' concept.
            If MtrabajadorConcepto("51").Capturado = True Then
                If MtrabajadorConcepto("51").Cap1 <> 0 Then
                    MtrabajadorConcepto("51").Total = MtrabajadorConcepto("51").Cap1
                ElseIf MtrabajadorConcepto("51").Cap2 <> 0 Then
                    MtrabajadorConcepto("51").Total = MtrabajadorConcepto("51").Cap2
                ElseIf MtrabajadorConcepto("51").Cap3 <> 0 Then
                    MtrabajadorConcepto("51").Total = MtrabajadorConcepto("51").Cap3
                End If
            End If

            If MtrabajadorConcepto("51A").Cap1 <> 0 Then
                MtrabajadorConcepto("51A").Total = MtrabajadorConcepto("51A").Cap1
            ElseIf MtrabajadorConcepto("51A").Cap2 <> 0 Then
                MtrabajadorConcepto("51A").Total = MtrabajadorConcepto("51A").Cap2
            ElseIf MtrabajadorConcepto("51A").Cap3 <> 0 Then
                MtrabajadorConcepto("51A").Total = MtrabajadorConcepto("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax on the part of concepts 30 and 21 above EX30 and EX21 when they fall under
    ''' rule 86. Each excess is turned into a monthly share, the extra tax that share adds to a
    ''' 30-day salary is found, and that effective rate is applied to the whole excess. The sum goes
    ''' to 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Ipt30 As New CLS_IMPUESTOS
        Dim Iptaa30 As New CLS_IMPUESTOS
        Dim Iptaia30 As New CLS_IMPUESTOS

        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim PROM30 As Double
            Dim DIAS_TCONTRATO As Integer = 30

            'Calculo en dias del salario promedio obtenido en d_30_PRIMA_VACACIONAL
            PROM30 = (mTRABAJADOR.SueldoDiario * DIAS_TCONTRATO)

            Dim ISPTT As Double
            Dim ISPTAA As Double
            Dim ISPTAIAA As Double
            Dim CREDT As Double ' credito
            Dim CREDAA As Double
            Dim CREDAIAA As Double
            Dim TotalExceso As Double
            Dim TotalDiasExceso As Double
            Dim TotalTEEntreDiasEx As Double

            ' Baseline tax on 30 days of salary; both excess calculations subtract it to get the
            ' marginal tax.
            Ipt30.CalculoReglamento113_(PROM30)

            If Con("30").Reglamento = 86 Then

                ' A captured 51B takes Cap1. Otherwise, a captured 51D with Cap3 equal to 1
                ' supplies Cap1 as the amount; with any other Cap3, ISPTT stays at zero.
                If Con("51B").Capturado Then
                    ISPTT = Con("51B").Cap1
                ElseIf Con("51D").Capturado Then
                    If Con("51D").Cap3 = 1 Then
                        ISPTT = Con("51D").Cap1
                    End If
                Else

                    'Total de exceso IAA
                    TotalExceso = (Con("30").Total - Con!EX30.Total)

                    'Calculo de los dias causados en exceso por vacaciones
                    TotalDiasExceso = TotalExceso / 365 * DIAS_TCONTRATO

                    'Sueldo promedio anual actual + total de dias causados en exceso
                    Dim promedio30 As Double = PROM30 + TotalDiasExceso
                    Iptaa30.CalculoReglamento113_(promedio30)

                    'Calculo de ISPT anual de dias IAA
                    ISPTT = (Iptaa30.ISPT - Ipt30.ISPT)

                    ' Example: an excess of 3650 gives a monthly share of 300. If that share adds
                    ' 60 of tax, the factor is 0.2 and the amount is 3650 × 0.2 = 730. The zero
                    ' check prevents 0/0 from producing NaN.
                    If TotalDiasExceso <> 0 Then

                        'Calculo del factor de ISPT para exceso IAA
                        Dim FactorISPTIAA As Double = (ISPTT / TotalDiasExceso)

                        'Calculo del ISPT para exceso de dias IAA
                        ISPTT = TotalExceso * FactorISPTIAA

                    Else
                        ISPTT = 0
                    End If

                End If

            Else
                ISPTT = 0
            End If

            ' Same marginal-rate method for concept 21 against EX21. It is not subject to the 51B
            ' or 51D captures, so it is added even when 51B was captured.
            If Con("21").Reglamento = 86 Then

                TotalTEEntreDiasEx = (Con("21").Total - Con!EX21.Total)
                TotalDiasExceso = (TotalTEEntreDiasEx) / 365 * DIAS_TCONTRATO
                Dim promedioaa As Double = PROM30 + TotalDiasExceso
                Iptaia30.CalculoReglamento113_(promedioaa)

                'Calculo de ISPT de dias de exceso
                ISPTAIAA = (Iptaia30.ISPT - Ipt30.ISPT)


                If TotalDiasExceso <> 0 Then

                    'Calculo del factor de ISPT actual
                    Dim Factorisptaia As Double = (ISPTAIAA / TotalDiasExceso)

                    'Calculo del ISPT para exceso de dias
                    ISPTAIAA = TotalTEEntreDiasEx * Factorisptaia
                Else
                    ISPTAIAA = 0
                End If
            Else
                ISPTAIAA = 0
            End If


            ' This overwrites 51B's Total, captured or not. d_51B_AJUSTE_ISPT_ can later replace
            ' it again from a non-zero capture.
            Con("51B").Total = ISPTT + ISPTAIAA


            'Evento especial ***********************************************************************
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then 'Ajuste manual solo credito y empleo

                'Solo credito
                Con("51A").Total = 0
                ' In a special period that is not also IsEspecial2, the regular tax concepts are
                ' zeroed and only 51B keeps a value.
                Con("51").Total = 0
                Con!IMP1.Total = 0
                Con!CRED.Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets 51C either from a capture or as PGR3 times the effective tax rate on a month of daily
    ''' salary. The month length comes from the period's start date, so it is 28 to 31 days.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CreditoTotalPgr As Double = 0
        Dim Ipt As New CLS_IMPUESTOS

        Try

            Dim DiasDivision As Integer
            Dim CalculoCredito As Double
            Dim PgrPeriodo As Double

            Dim CI As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

            ' Captured but with every field zero gives an explicit total of 0 rather than keeping
            ' the previous Total.
            If CI.Capturado Then
                If CI.Cap1 <> 0 Then
                    CI.Total = CI.Cap1
                ElseIf CI.Cap2 <> 0 Then
                    CI.Total = CI.Cap2
                ElseIf CI.Cap3 <> 0 Then
                    CI.Total = CI.Cap3
                Else
                    CI.Total = 0
                End If
            Else

                'Quincena normal

                DiasDivision = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Example: daily salary 500 in a 30-day month gives 15000; a tax of 1500 gives a
                ' rate of 0.10, and PGR3 of 2000 yields 200. With a zero salary the divisor is
                ' zero, and Double division returns Infinity or NaN instead of throwing.
                Dim AcumuladoPeriodo As Double = mTRABAJADOR.SueldoDiario * DiasDivision

                Ipt.CalculoReglamento113_(AcumuladoPeriodo)


                'Division de Impuestos entre Salarios Pagados

                CreditoTotalPgr = Ipt.ISPT / AcumuladoPeriodo

                PgrPeriodo = mCONCEPTOS!PGR3.Total
                CalculoCredito = PgrPeriodo * CreditoTotalPgr
                CI.Total = CalculoCredito
            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only captured 51D is set: Cap1 when Cap3 is 0, otherwise the token 0.01. When Cap3 is 1,
    ''' d_51x_REGLAMENTO_86_ takes Cap1 into 51B instead.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If c51D.Capturado Then

                If c51D.Cap3 = 0 Then
                    c51D.Total = c51D.Cap1
                Else
                    'Lo limito porque si es 1 viene de la preparacion de resumen total
                    c51D.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture field replaces 51B without checking Capturado; with all fields
    ''' zero, 51B keeps the value left by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CON("51B").Cap1 <> 0 Then
                CON("51B").Total = CON("51B").Cap1
            ElseIf CON("51B").Cap2 <> 0 Then
                CON("51B").Total = CON("51B").Cap2
            ElseIf CON("51B").Cap3 <> 0 Then
                CON("51B").Total = CON("51B").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured 51C takes Cap1 (0 when Cap1 is zero). Otherwise each pending balance for 51C adds
    ''' its instalment to the existing Total, capped at what is left of the balance.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            If mCONCEPTOS("51C").Capturado = True Then

                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else
                If Not mSALDOS Is Nothing Then

                    For Each S As CLS_SALDOS In mSALDOS
                        If S.ClaveConcepto = "51C" Then
                            ' Example: balance 1000 with instalment 300 adds 300 and leaves 700.
                            ' Balance 200 with instalment 300 gives -100, so only the 200 is added
                            ' and the remaining balance becomes 0.
                            Dim Faltante As Double = S.Saldo - S.Descuento

                            With mCONCEPTOS("51C")
                                .Total = .Total + IIf(Faltante > 0, S.Descuento, S.Saldo)
                                ' With several 51C balances, Total accumulates all their amounts,
                                ' but Saldo keeps only the last one's remainder.
                                mCONCEPTOS("51C").Saldo = IIf(Faltante > 0, Faltante, 0)
                            End With

                        End If

                    Next
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture field replaces 51E without checking Capturado; with all fields
    ''' zero, the existing Total is kept.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CON("51E").Cap1 <> 0 Then
                CON("51E").Total = CON("51E").Cap1
            ElseIf CON("51E").Cap2 <> 0 Then
                CON("51E").Total = CON("51E").Cap2
            ElseIf CON("51E").Cap3 <> 0 Then
                CON("51E").Total = CON("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' When captured, 51F takes Cap1 even if it is zero; Cap2 and Cap3 are not consulted.
    ''' </summary>
    Function d_51F_AjusteDeImpuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CON("51F").Capturado = True Then
                CON("51F").Total = CON("51F").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51F_AjusteDeImpuesto : " & ex.Message)

        End Try
    End Function


#End Region

End Class
