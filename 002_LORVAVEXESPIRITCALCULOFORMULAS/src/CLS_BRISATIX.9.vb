' Computes one worker's payroll tax and contribution concepts for one period by reading and
' rewriting the Total of entries in a concept collection keyed by codes such as "PGR1", "IMP1",
' "CRED", "51" and "51A". Tax amounts come from CLS_TABLAS_IMPUESTOS rows applied as (base -
' LimiteInferior) * Excedente/100 + CuotaFija, or from CLS_IMPUESTOS calculators, and
' month-to-date figures come from the AcumuladoMensual of a second collection. In most places a
' nonzero capture in Cap1, then Cap2, then Cap3 replaces the computed Total. The methods share
' state only through these collections, so the order in which the program runs them matters: for
' example, the vouchers method reads concept 45's Total, and the article-86 method zeroes totals
' that the tax methods wrote. Errors in a calculation body are caught and shown in a message box,
' not rethrown.
Imports Espirit = LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the period's tax from a monthly projection: gravable income so far this month
    ''' (current PGR1 plus accumulated PGR1) plus the daily salary for the days still to be paid.
    ''' Before month end it books the tax and credit on that projection minus the tax and credit on
    ''' income so far. At month end it books the month's tax and credit minus the accumulated IMP1
    ''' and CRED. The net then goes to 51 when positive or to 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Luc As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Porcentaje As Double
            Dim LimiteInferior2 As Double
            Dim LimiteSuperior2 As Double
            Dim ISPT As Double
            Dim ISPTpcm As Double
            Dim ISPTnopcm As Double
            Dim ISPTNOMINA As Double
            Dim ISPT1 As Double
            Dim ISPT2 As Double
            Dim ISPTs As Double
            Dim PCM1 As Double
            Dim TotSusp As Double

            Dim Tabla113 As CLS_TABLAS_IMPUESTOS
            Dim Tabla114 As CLS_TABLAS_IMPUESTOS
            Dim Tabla115 As CLS_TABLAS_IMPUESTOS

            Dim DiasNominaPosteriores As Integer
            Dim DiasPeriodoPosteriores As Integer
            Dim DiasXSecuencia As Integer
            Dim DiasDifProporcion As Integer

            Dim DiasVacAntes As Integer
            Dim DiasVacAnterior As Integer

            ' Counts only the sequences after the current one, so SecuenciasMes 2 and SecuenciaActual 1 give 1. A
            ' current sequence past the month's count is clamped to 0 below.
            DiasNominaPosteriores = Periodo.SecuenciasMes - Periodo.SecuenciaActual
            Dim DiasNominaCalculo As Integer
            ' These are the current period's paid days (DVIG + SEPD + DVAC), used as the numerator
            ' of every proration in this method.
            DiasNominaCalculo = Conc("DVIG").Total + Conc("SEPD").Total + Conc("DVAC").Total
            Dim DiasNomina As Integer
            DiasNomina = DiasNominaCalculo + Luc("DVIG").AcumuladoMensual + Luc("SEPD").AcumuladoMensual + Luc("DVAC").AcumuladoMensual
            ' DiasVacAntes is the month-to-date sum of the same three day concepts, so it is zero
            ' when no earlier period of this month recorded days. In that case IMP1 and CRED are
            ' prorated further down.
            DiasVacAntes = Luc("DVIG").AcumuladoMensual + Luc("SEPD").AcumuladoMensual + Luc("DVAC").AcumuladoMensual
            If DiasNominaPosteriores < 0 Then DiasNominaPosteriores = 0
            ' Any category other than "SEMANAL" counts 15 days per sequence. Example: a weekly
            ' period with SecuenciasMes 4 and SecuenciaActual 2 gives 2 later sequences, 14
            ' projected days and a 28-day proration base.
            DiasXSecuencia = IIf(Periodo.Categoria = "SEMANAL", 7, 15)
            DiasPeriodoPosteriores = IIf(Periodo.IsMesFin, 0, DiasNominaPosteriores * DiasXSecuencia)
            DiasDifProporcion = Periodo.SecuenciasMes * DiasXSecuencia

            Dim PgrProporcionMes As Double
            ' Example: current PGR1 2000, nothing accumulated, SueldoDiario 300 and 14 later days
            ' give 2000 + 4200 = 6200. At month end the projected days are 0, so this equals
            ' PgrProporcionAntes.
            PgrProporcionMes = Conc("PGR1").Total + Luc("PGR1").AcumuladoMensual + Trabajador.SueldoDiario * DiasPeriodoPosteriores

            Dim PgrProporcionAntes As Double
            PgrProporcionAntes = Conc("PGR1").Total + Luc("PGR1").AcumuladoMensual

            Dim ImpCreditAcumNom As Boolean = False

            ' Tax is only computed when this period itself has positive gravable income; otherwise
            ' IMP1, CRED and SUBS are all set to zero.
            If Conc("PGR1").Total > 0 Then

                ' Table 113 supplies the tax bracket for the projected amount, and the CuotaFija
                ' of the table 115 row is taken as the credit.
                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrProporcionMes)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrProporcionMes)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrProporcionMes)

                LimiteInferior = Tabla113.LimiteInferior
                CuotaFija = Tabla113.CuotaFija
                Porcentaje = Tabla113.Excedente / 100

                ' Example: base 6200, LimiteInferior 5000, Excedente 10 and CuotaFija 300 give
                ' 1200 * 0.10 + 300 = 420.
                ISPT1 = ((PgrProporcionMes - LimiteInferior) * Porcentaje) + CuotaFija

                Dim CreditoSalario As Double = Tabla115.CuotaFija

                Dim ImpuestoPCMProv As Double = ISPT1 - CreditoSalario
                Dim ImpuestoProv As Double = Luc("IMP1").AcumuladoMensual - Luc("CRED").AcumuladoMensual

                ' The flag records whether the projected tax exceeds the projected credit. It
                ' decides the month-end handling of a negative net further down.
                If ImpuestoPCMProv > 0 Then
                    ImpCreditAcumNom = True
                End If

                ' Mid-month, both tables are looked up again for income so far, and the booked
                ' amounts are the increase from that to the full-month projection.
                If Periodo.IsMesFin = False Then

                    Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrProporcionAntes)
                    Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrProporcionAntes)
                    Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrProporcionAntes)

                    LimiteInferior = Tabla113.LimiteInferior
                    CuotaFija = Tabla113.CuotaFija
                    Porcentaje = Tabla113.Excedente / 100
                    ISPT2 = ((PgrProporcionAntes - LimiteInferior) * Porcentaje) + CuotaFija

                    Dim CreditoSalarioPcmAntes As Double = Tabla115.CuotaFija

                    ISPTs = ISPT1 - ISPT2
                    PCM1 = CreditoSalario - CreditoSalarioPcmAntes
                Else
                    ' At month end the month's tax and credit are reduced by what earlier periods
                    ' of the month already booked as IMP1 and CRED.
                    ISPTs = ISPT1 - Luc("IMP1").AcumuladoMensual
                    PCM1 = CreditoSalario - Luc("CRED").AcumuladoMensual
                End If

                Conc("IMP1").Total = ISPTs
                Conc("CRED").Total = PCM1
                Conc("SUBS").Total = 0

                ' A captured IMP1 takes the first nonzero of Cap1..Cap3. CRED below takes any
                ' nonzero capture without checking its Capturado flag.
                If Conc("IMP1").Capturado Then
                    If Not Conc("IMP1").Cap1 = 0 Then
                        Conc("IMP1").Total = Conc("IMP1").Cap1
                    ElseIf Not Conc("IMP1").Cap2 = 0 Then
                        Conc("IMP1").Total = Conc("IMP1").Cap2
                    ElseIf Not Conc("IMP1").Cap3 = 0 Then
                        Conc("IMP1").Total = Conc("IMP1").Cap3
                    End If
                End If
                If Not Conc("CRED").Cap1 = 0 Then
                    Conc("CRED").Total = Conc("CRED").Cap1
                ElseIf Not Conc("CRED").Cap2 = 0 Then
                    Conc("CRED").Total = Conc("CRED").Cap2
                ElseIf Not Conc("CRED").Cap3 = 0 Then
                    Conc("CRED").Total = Conc("CRED").Cap3
                End If

            Else
                Conc("IMP1").Total = 0
                Conc("CRED").Total = 0
                Conc("SUBS").Total = 0
            End If

            ' Example of the proration: a 28-day base and 7 current days keep one quarter of IMP1
            ' and CRED.
            If DiasVacAntes = 0 Then
                Conc("IMP1").Total = Conc("IMP1").Total / DiasDifProporcion * DiasNominaCalculo
                Conc("CRED").Total = Conc("CRED").Total / DiasDifProporcion * DiasNominaCalculo
            End If

            ' A net of exactly zero enters neither branch, so 51 and 51A keep whatever Totals they
            ' already held.
            ISPTs = Conc("IMP1").Total - Conc("CRED").Total


            If ISPTs > 0 Then

                ' Month-end adjustment. Payroll type "6" prorates the net by current days over the
                ' month's base. Other types subtract the accumulated 51A unless both 51 and 51A
                ' have month accumulations.
                If Periodo.IsMesFin Then

                    If Not (Periodo.TipoNomina.ToString.Trim = "6") Then
                        If (Not Luc("51").AcumuladoMensual = 0) And (Not Luc("51A").AcumuladoMensual = 0) Then
                            ISPTs = ISPTs
                        Else
                            ISPTs = ISPTs - Luc("51A").AcumuladoMensual
                        End If
                    Else
                        ISPTs = ISPTs / DiasDifProporcion * DiasNominaCalculo
                    End If
                End If

                Conc("51").Total = ISPTs
                Conc("51A").Total = 0

            ElseIf ISPTs < 0 Then

                ' A negative net is adjusted only at month end. If the projected tax exceeded the
                ' credit, only type "6" prorates it. Otherwise, type "6" subtracts the accumulated
                ' 51 and then prorates. Other types subtract the accumulated 51 unless both 51 and
                ' 51A have accumulations. The result is booked as a negative 51A.
                If Periodo.IsMesFin Then

                    If ImpCreditAcumNom Then

                        If Not (Periodo.TipoNomina.ToString.Trim = "6") Then
                            ISPTs = ISPTs
                        Else
                            ISPTs = ISPTs / DiasDifProporcion * DiasNominaCalculo
                        End If
                    Else
                        If Not (Periodo.TipoNomina.ToString.Trim = "6") Then
                            If (Not Luc("51").AcumuladoMensual = 0) And (Not Luc("51A").AcumuladoMensual = 0) Then
                                ISPTs = ISPTs
                            Else
                                ISPTs = ISPTs - Luc("51").AcumuladoMensual
                            End If
                        Else
                            ISPTs = ISPTs - Luc("51").AcumuladoMensual
                            ISPTs = ISPTs / DiasDifProporcion * DiasNominaCalculo
                        End If
                    End If

                End If

                Conc("51").Total = 0
                Conc("51A").Total = ISPTs

            End If

            ' A captured 51 overrides and clears 51A. The 51A check runs afterwards, so when both
            ' are captured, 51A keeps its capture and 51 ends at zero.
            If Conc("51").Capturado Then
                If Not Conc("51").Cap1 = 0 Then
                    Conc("51").Total = Conc("51").Cap1
                ElseIf Not Conc("51").Cap2 = 0 Then
                    Conc("51").Total = Conc("51").Cap2
                ElseIf Not Conc("51").Cap3 = 0 Then
                    Conc("51").Total = Conc("51").Cap3
                End If
                Conc("51A").Total = 0
            End If

            If Conc("51A").Capturado Then
                If Not Conc("51A").Cap1 = 0 Then
                    Conc("51A").Total = Conc("51A").Cap1
                ElseIf Not Conc("51A").Cap2 = 0 Then
                    Conc("51A").Total = Conc("51A").Cap2
                ElseIf Not Conc("51A").Cap3 = 0 Then
                    Conc("51A").Total = Conc("51A").Cap3
                End If
                Conc("51").Total = 0
            End If

            ' This runs after 51 and 51A are derived, so a captured IMP1 or CRED shows Cap1, even
            ' a zero Cap1, without changing 51 or 51A.
            If Conc("IMP1").Capturado Then Conc("IMP1").Total = Conc("IMP1").Cap1
            If Conc("CRED").Capturado Then Conc("CRED").Total = Conc("CRED").Cap1

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the current period's gravable income to a month of DiasProyecta days, looks up tax,
    ''' subsidy and credit for that monthly amount, and scales each back to the period's payroll
    ''' days. It then books the net IMP1 - (SUBS + CRED) as 51 when positive, or as 51A otherwise.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim dtANUALES As DataTable

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Porcentaje As Double
            Dim LimiteInferior2 As Double
            Dim Porcentaje2 As Double
            Dim ISPT As Double
            Dim ISPTpcm As Double
            Dim ISPTnopcm As Double
            Dim ISPTNOMINA As Double

            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The parameter value is replaced by the fixed 30.4166, so this method's projection
            ' does not follow gPARAMS02.DiasProyecta.
            DiasProyecta = 30.4166

            Dim DiasNomina As Double
            DiasNomina = Conc("DNOM").Total + Conc("DPEND").Total

            Dim PgrProyecta As Double
            ' Example: PGR1 3000 over 15 payroll days is 200 a day, and 200 * 30.4166 = 6083.32 is
            ' the monthly base.
            PgrProyecta = (Conc("PGR1").Total / DiasNomina) * DiasProyecta

            ' A nonzero capture of PGR1 replaces its Total regardless of the Capturado flag, and
            ' the monthly base is projected again from it.
            If Not Conc("PGR1").Cap1 = 0 Then
                Conc("PGR1").Total = Conc("PGR1").Cap1
                PgrProyecta = (Conc("PGR1").Total / DiasNomina) * DiasProyecta
            ElseIf Not Conc("PGR1").Cap2 = 0 Then
                Conc("PGR1").Total = Conc("PGR1").Cap2
                PgrProyecta = (Conc("PGR1").Total / DiasNomina) * DiasProyecta
            ElseIf Not Conc("PGR1").Cap3 = 0 Then
                Conc("PGR1").Total = Conc("PGR1").Cap3
                PgrProyecta = (Conc("PGR1").Total / DiasNomina) * DiasProyecta
            End If
            ' With no payroll days there is nothing to project.
            If DiasNomina = 0 Then PgrProyecta = 0

            Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrProyecta)
            Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrProyecta)
            Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrProyecta)

            LimiteInferior = Tabla113.LimiteInferior
            CuotaFija = Tabla113.CuotaFija
            Porcentaje = Tabla113.Excedente / 100

            Dim ImpPgrProyecta1 As Double
            ImpPgrProyecta1 = ((PgrProyecta - LimiteInferior) * Porcentaje) + CuotaFija
            ' Monthly tax is brought back to the period. Example: 600 of monthly tax over 15
            ' payroll days gives 600 / 30.4166 * 15 ≈ 295.89.
            Conc("IMP1").Total = ImpPgrProyecta1 / DiasProyecta * DiasNomina

            If Conc("IMP1").Capturado Then
                If Not Conc("IMP1").Cap1 = 0 Then
                    Conc("IMP1").Total = Conc("IMP1").Cap1
                ElseIf Not Conc("IMP1").Cap2 = 0 Then
                    Conc("IMP1").Total = Conc("IMP1").Cap2
                ElseIf Not Conc("IMP1").Cap3 = 0 Then
                    Conc("IMP1").Total = Conc("IMP1").Cap3
                End If
            End If

            ' The CuotaFija of the table 114 row is held in ISPT and acts as the fixed part of the
            ' subsidy formula.
            LimiteInferior2 = Tabla114.LimiteInferior
            ISPT = Tabla114.CuotaFija
            Porcentaje2 = Tabla114.Excedente / 100

            Dim ImpPgrProyecta2 As Double
            ' The subsidy multiplies table 113's percentage by table 114's percentage, then by
            ' gPARAMS02.FactorSubcidio. SUBN receives the unfactored amount minus SUBS, so SUBS +
            ' SUBN equals the unfactored subsidy for the period.
            ImpPgrProyecta2 = (((PgrProyecta - LimiteInferior2) * Porcentaje * Porcentaje2) + ISPT) * gPARAMS02.FactorSubcidio
            Conc("SUBS").Total = ImpPgrProyecta2 / DiasProyecta * DiasNomina
            Conc("SUBN").Total = (((PgrProyecta - LimiteInferior2) * Porcentaje * Porcentaje2) + ISPT - ImpPgrProyecta2) / DiasProyecta * DiasNomina

            Dim CreditoSalarioPcmAntes As Double

            CreditoSalarioPcmAntes = Tabla115.CuotaFija
            ' The table 115 credit is prorated the same way. A nonzero capture then replaces it
            ' without checking the Capturado flag.
            Conc("CRED").Total = CreditoSalarioPcmAntes / DiasProyecta * DiasNomina

            If Not Conc("CRED").Cap1 = 0 Then
                Conc("CRED").Total = Conc("CRED").Cap1
            ElseIf Not Conc("CRED").Cap2 = 0 Then
                Conc("CRED").Total = Conc("CRED").Cap2
            ElseIf Not Conc("CRED").Cap3 = 0 Then
                Conc("CRED").Total = Conc("CRED").Cap3
            End If

            Dim ISPTs As Double
            ' A net of zero goes to the else branch, leaving 51 at zero and 51A at zero.
            ISPTs = Conc("IMP1").Total - (Conc("SUBS").Total + Conc("CRED").Total)

            If ISPTs > 0 Then
                Conc("51").Total = ISPTs
                Conc("51A").Total = 0
            Else
                Conc("51").Total = 0
                Conc("51A").Total = ISPTs
            End If

            ' Here 51 needs its Capturado flag and 51A only a nonzero capture. Unlike the
            ' proportional method, neither override clears the other concept.
            If Conc("51").Capturado Then
                If Not Conc("51").Cap1 = 0 Then
                    Conc("51").Total = Conc("51").Cap1
                ElseIf Not Conc("51").Cap2 = 0 Then
                    Conc("51").Total = Conc("51").Cap2
                ElseIf Not Conc("51").Cap3 = 0 Then
                    Conc("51").Total = Conc("51").Cap3
                End If
            End If

            If Not Conc("51A").Cap1 = 0 Then
                Conc("51A").Total = Conc("51A").Cap1
            ElseIf Not Conc("51A").Cap2 = 0 Then
                Conc("51A").Total = Conc("51A").Cap2
            ElseIf Not Conc("51A").Cap3 = 0 Then
                Conc("51A").Total = Conc("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax 51B on concepts 30 and 21 when their Reglamento is 86. Each gravable
    ''' amount is spread over a month, the tax with and without that share is compared, and the
    ''' resulting marginal rate is applied to the whole gravable amount. Example with DiasProyecta
    ''' 30.4: gravable 12000 gives a share of 12000 / 365 * 30.4 ≈ 999.45. If the tax rises by 150,
    ''' the rate is about 0.15008 and the tax is about 1801.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestoSinV86 As New CLS_IMPUESTOS
        Dim Impuesto86 As New CLS_IMPUESTOS
        Dim Impuesto86_2 As New CLS_IMPUESTOS
        Try
            Dim Conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim PgrProyectaSinV86 As Double
            Dim GravableV As Double
            Dim CiiT As Double
            Dim GravableCiiT As Double
            Dim PgrProyectaConV86 As Double
            Dim IsptConV86 As Double
            Dim VariacionIspt As Double
            Dim FactorIsptV86 As Double
            Dim ImpuestoV86 As Double
            Dim GravableV2 As Double
            Dim CiiT2 As Double
            Dim GravableCiiT2 As Double
            Dim ImpuestoV86_2 As Double

            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            ' This is the salary-only monthly base. Each concept's tax increase is measured
            ' against its tax, computed once.
            PgrProyectaSinV86 = mTRABAJADOR.SueldoDiario * DiasProyecta

            ImpuestoSinV86.CalculoReglamento113SinSubsEmp_(PgrProyectaSinV86)

            ' A captured 51B takes Cap1 and skips all of the calculation, including the clearing
            ' of regular tax in special periods.
            If Conc("51B").Capturado Then
                Conc("51B").Total = Conc("51B").Cap1
            Else
                If Conc("30").Reglamento = 86 Then
                    If Conc("51B").Capturado Then
                        ImpuestoV86 = Conc("51B").Cap1
                    Else
                        ' Only the non-exempt part (Total minus EX30) is taxed.
                        GravableV = Conc("30").Total - Conc("EX30").Total
                        CiiT = (GravableV / 365) * DiasProyecta
                        GravableCiiT = PgrProyectaSinV86 + CiiT

                        Impuesto86.CalculoReglamento113SinSubsEmp_(GravableCiiT)

                        VariacionIspt = Impuesto86.ISPT - ImpuestoSinV86.ISPT

                        ' A zero share would make the rate undefined, so the concept contributes
                        ' nothing.
                        If Not CiiT = 0 Then
                            FactorIsptV86 = VariacionIspt / CiiT
                            ImpuestoV86 = GravableV * FactorIsptV86
                        Else
                            ImpuestoV86 = 0
                        End If

                        ' If 890Z or 590Z is captured and either has a nonzero Cap1, concept 30's
                        ' part is dropped; concept 21's part is still computed.
                        If (Conc("890Z").Capturado Or Conc("590Z").Capturado) And (Not Conc("890Z").Cap1 = 0 Or Not Conc("590Z").Cap1 = 0) Then
                            ImpuestoV86 = 0
                        End If

                    End If

                Else
                    ImpuestoV86 = 0
                End If

                If Conc("21").Reglamento = 86 Then

                    GravableV2 = Conc("21").Total - Conc("EX21").Total
                    ' Concept 21 spreads its share over a fixed 30.4 days instead of DiasProyecta.
                    CiiT2 = (GravableV2 / 365) * 30.4
                    GravableCiiT2 = PgrProyectaSinV86 + CiiT2

                    Impuesto86_2.CalculoReglamento113SinSubsEmp_(GravableCiiT2)

                    VariacionIspt = Impuesto86_2.ISPT - ImpuestoSinV86.ISPT

                    If Not CiiT2 = 0 Then
                        FactorIsptV86 = VariacionIspt / CiiT2
                        ImpuestoV86_2 = GravableV2 * FactorIsptV86
                    Else
                        ImpuestoV86_2 = 0
                    End If

                Else
                    ImpuestoV86_2 = 0
                End If

                Conc("51B").Total = ImpuestoV86 + ImpuestoV86_2

                ' In periods that are IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, leaving 51B as the period's only tax amount.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    Conc("51A").Total = 0
                    Conc("51").Total = 0
                    Conc("IMP1").Total = 0
                    Conc("CRED").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured amount, or from an effective tax rate applied to PGR3. The rate is
    ''' the tax on a full month of daily salary, using the days in the month of FechaInicial,
    ''' divided by that monthly salary. Example: 300 * 31 = 9300 and a tax of 900 give a rate of
    ''' about 0.0968, so a PGR3 of 2000 yields about 193.55.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ImpSinV79 As New CLS_IMPUESTOS
        Try
            Dim DiasDelMes As Integer
            Dim PgrProyectaSinV86 As Double
            Dim PgrPorDia As Double = 0
            Dim PgrParaCons As Double
            Dim ValorSustDiasCarg As Double

            Dim Conc51C As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' A captured 51C takes the first nonzero capture, or zero if all three are zero.
            If Conc51C.Capturado Then
                If Not Conc51C.Cap1 = 0 Then
                    Conc51C.Total = Conc51C.Cap1
                ElseIf Not Conc51C.Cap2 = 0 Then
                    Conc51C.Total = Conc51C.Cap2
                ElseIf Not Conc51C.Cap3 = 0 Then
                    Conc51C.Total = Conc51C.Cap3
                Else
                    Conc51C.Total = 0
                End If
            Else

                DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                PgrProyectaSinV86 = mTRABAJADOR.SueldoDiario * DiasDelMes

                ImpSinV79.CalculoReglamento113_(PgrProyectaSinV86)

                PgrPorDia = ImpSinV79.ISPT / PgrProyectaSinV86

                PgrParaCons = mCONCEPTOS("PGR3").Total

                ValorSustDiasCarg = PgrParaCons * PgrPorDia

                Conc51C.Total = ValorSustDiasCarg

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D: a negative Cap1 becomes a positive 890Z Total
    ''' (Cap1 -500 gives 500), and a positive Cap1 becomes the 590Z Total. Only Cap1 is read. Every
    ''' capture field and total of 51D is then reset, so a capture whose Cap1 is zero is simply
    ''' discarded.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conc51d As CLS_CONCEPTO = mCONCEPTOS("51D")

            If Conc51d.Capturado Then

                If Not Conc51d.Cap1 = 0 Then

                    If Conc51d.Cap1 < 0 Then

                        mCONCEPTOS.Item("890Z").Total = Conc51d.Cap1 * -1

                    ElseIf Conc51d.Cap1 > 0 Then

                        mCONCEPTOS.Item("590Z").Total = Conc51d.Cap1

                    End If

                End If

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

    ''' <summary>
    ''' The first nonzero capture replaces 51B's Total. If all three are zero, the Total stays as it
    ''' was, for example as computed by the article-86 method.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("51B").Cap1 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf Not .Item("51B").Cap2 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf Not .Item("51B").Cap3 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51C is charged from outstanding balances. Each balance row for 51C adds
    ''' its installment while the balance exceeds it, or else the whole remaining balance. Example:
    ''' Saldo 1000 and Descuento 300 add 300 and leave 700. Saldo 200 and Descuento 300 add 200 and
    ''' leave 0. The Total is added to rather than reset, and with several matching rows Saldo holds
    ''' the last row's remainder.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If Not mCONCEPTOS("51C").Cap1 = 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim Saldos As CLS_SALDOS
                    For Each Saldos In mSALDOS
                        If Saldos.ClaveConcepto = "51C" Then
                            Dim Rest As Double
                            Rest = Saldos.Saldo - Saldos.Descuento
                            mCONCEPTOS("51C").Total += IIf(Rest > 0, Saldos.Descuento, Saldos.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Rest > 0, Rest, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture replaces 51E's Total; otherwise the Total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("51E").Cap1 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf Not .Item("51E").Cap2 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf Not .Item("51E").Cap3 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's IMSS deduction. It multiplies the integrated daily salary by each rate
    ''' in the newest percentage row and by the contributed days. The minimum-salary base is
    ''' UMA_Diario when concept 52 has AplicaUma "SI", or SalarioMinimoDf otherwise.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Luc As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SalarioMinimo As Double
            Dim SueldoDiarioIntegrado As Double
            Dim PorcImss As DataRow()
            Dim drPorcImss As DataRow
            Dim CyptEnfPad As Double
            Dim PorcPrestDin As Double
            Dim CredPrestDin As Double
            Dim Cpt_IvtEnvPen As Double
            Dim Cpt_IvtInvVida As Double
            Dim CpT_CvtCesVej As Integer
            Dim CpT_IvsCesVej As Integer
            Dim EnfPadronUV As Double
            Dim PrestDinUV As Double
            Dim SalarioMinimoUV As Double
            Dim Pensionados As Double
            Dim IvsCesVejUV As Double
            Dim IvsInvVida As Double
            Dim DiasMes As Integer
            Dim DiasCotizadosUV As Double
            Dim FaltasPeriodo As Double

            SalarioMinimo = IIf(Conc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioMinimoUV = IIf(Conc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasDescontarDAUS As Double

            Dim DiasHuelga As Double

            DiasDescontarDAUS = Luc("DAUS").AcumuladoMensual - Luc("DIASP").AcumuladoMensual

            DiasDescontarDAUS = DiasDescontarDAUS - (Luc("DIASM").AcumuladoMensual + Luc("DIAST").AcumuladoMensual)

            If DiasHuelga >= 7 Then
                DiasDescontarDAUS = DiasDescontarDAUS - 7
            Else
                DiasDescontarDAUS = 0
            End If

            Dim DiasDescontarComoNo45 As Double
            DiasDescontarComoNo45 = Conc("DAUS").Total
            Dim DiasNoCotizados As Double

            DiasNoCotizados = DiasDescontarDAUS + DiasDescontarComoNo45
            DiasNoCotizados = IIf(DiasNoCotizados < 0, 0, DiasNoCotizados)
            DiasNoCotizados = 0
            ' The contributed days are the sum of all of the period's day concepts.
            DiasCotizadosUV = Conc("DNOM").Total + Conc("DVAC").Total + Conc("DPEND").Total + Conc("DIASC").Total + Conc("SEPD").Total + Conc("DFXV").Total + Conc("DPXP").Total + Conc("DIASZ").Total

            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim PgoConfianza As Double = 0

            If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                PgoConfianza = 1
            End If

            With mCONCEPTOS.Item("52")

                ' Three day counts are equal: contributed days minus incapacity days (DINCAP,
                ' DIASM, DIAST). The two used for the old-age and life-insurance parts also
                ' subtract the period's DAUS days. Example: 15 contributed days, 2 incapacity days
                ' and 1 DAUS day give 13 and 12.
                FaltasPeriodo = DiasCotizadosUV - (Conc("DINCAP").Total + Conc("DIASM").Total + Conc("DIAST").Total)

                Dim FaltasMesComplet As Double
                Dim FaltasMesEnComplet As Double

                FaltasMesComplet = DiasCotizadosUV - (Conc("DINCAP").Total + Conc("DIASM").Total + Conc("DIAST").Total)

                FaltasMesEnComplet = DiasCotizadosUV - (Conc("DINCAP").Total + Conc("DIASM").Total + Conc("DIAST").Total)

                Dim FaltasMes As Double

                FaltasMes = DiasCotizadosUV - DiasDescontarComoNo45 - (Conc("DINCAP").Total + Conc("DIASM").Total + Conc("DIAST").Total)

                Dim FaltasAntes As Double

                FaltasAntes = DiasCotizadosUV - DiasDescontarComoNo45 - (Conc("DINCAP").Total + Conc("DIASM").Total + Conc("DIAST").Total)

                ' A captured 52 takes Cap1 as is, and none of the branches below run.
                If .Capturado Then

                    .Total = .Cap1

                Else

                    SueldoDiarioIntegrado = Trabajador.SueldoIntegrado

                    ' The newest row dated no later than now is used. With no rows every rate
                    ' stays zero, and every part below computes to zero.
                    PorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If PorcImss.Length > 0 Then

                        drPorcImss = PorcImss(0)

                        ' Null columns count as zero. cvst and ivst are read as whole numbers
                        ' because they are used as multiples of the minimum salary that cap the
                        ' base.
                        CyptEnfPad = CDbl(IIf(Not IsDBNull(drPorcImss("cpt")), drPorcImss("cpt"), 0))
                        PorcPrestDin = CDbl(IIf(Not IsDBNull(drPorcImss("pdt")), drPorcImss("pdt"), 0))
                        CredPrestDin = CDbl(IIf(Not IsDBNull(drPorcImss("crpt")), drPorcImss("crpt"), 0))
                        Cpt_IvtEnvPen = CDbl(IIf(Not IsDBNull(drPorcImss("ivt")), drPorcImss("ivt"), 0))
                        Cpt_IvtInvVida = CDbl(IIf(Not IsDBNull(drPorcImss("cvt")), drPorcImss("cvt"), 0))
                        CpT_CvtCesVej = CInt(IIf(Not IsDBNull(drPorcImss("cvst")), drPorcImss("cvst"), 0))
                        CpT_IvsCesVej = CInt(IIf(Not IsDBNull(drPorcImss("ivst")), drPorcImss("ivst"), 0))

                    End If

                    ' Only the part of the salary above three minimum salaries pays this rate.
                    ' Example: SDI 500, minimum 100, rate 0.4 and 13 days give 200 * 0.004 * 13 =
                    ' 10.4. A salary below the threshold is clamped to zero.
                    EnfPadronUV = (SueldoDiarioIntegrado - (SalarioMinimo * 3)) * (CyptEnfPad / 100) * FaltasPeriodo


                    If EnfPadronUV < 0 Then
                        EnfPadronUV = 0
                    End If

                    PrestDinUV = SueldoDiarioIntegrado * (PorcPrestDin / 100) * FaltasMesComplet

                    Pensionados = SueldoDiarioIntegrado * (CredPrestDin / 100) * FaltasMesEnComplet

                    ' The base is capped at CpT_IvsCesVej minimum salaries. Example: a multiple of
                    ' 25 and a minimum of 100 limit the daily base to 2500.
                    If Trabajador.SueldoIntegrado >= (CpT_IvsCesVej * SalarioMinimo) Then

                        IvsCesVejUV = SalarioMinimo * CpT_IvsCesVej * (Cpt_IvtEnvPen / 100) * FaltasMes

                    Else

                        IvsCesVejUV = Trabajador.SueldoIntegrado * (Cpt_IvtEnvPen / 100) * FaltasMes

                    End If

                    If Trabajador.SueldoIntegrado >= (CpT_CvtCesVej * SalarioMinimo) Then

                        IvsInvVida = SalarioMinimo * CpT_CvtCesVej * (Cpt_IvtInvVida / 100) * FaltasAntes

                    Else

                        IvsInvVida = Trabajador.SueldoIntegrado * (Cpt_IvtInvVida / 100) * FaltasAntes

                    End If

                    If EnfPadronUV < 0 Then
                        EnfPadronUV = 0
                    End If

                    ' A worker earning no more than SalarioMinimoDf, even when UMA was the base,
                    ' pays no 52. The same sum is booked to PCOSM instead. Otherwise 52 carries
                    ' the sum and 52A is cleared.
                    If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        mCONCEPTOS.Item("52").Total = 0
                        mCONCEPTOS.Item("PCOSM").Total = EnfPadronUV + PrestDinUV + Pensionados + IvsCesVejUV + IvsInvVida

                    Else

                        mCONCEPTOS.Item("52").Total = EnfPadronUV + PrestDinUV + Pensionados + IvsCesVejUV + IvsInvVida
                        mCONCEPTOS.Item("52A").Total = 0

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 writes its Cap1 into both 53 and 45. Otherwise 53 copies concept 45's current
    ''' Total, so 45 must already be computed when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

End Class
