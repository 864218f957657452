' Computes payroll tax and contribution concepts for one worker and period by reading and
' overwriting entries of a concepts collection keyed by code. The 51 family first derives tax
' (IMP1), credit (CRED) and subsidy (SUBS), and then splits their net between 51 (positive) and
' 51A (negative). It does so either by projecting the whole month (ProporcionInversa) or by
' scaling a daily rate to DiasProyecta days (SA_). Other methods handle 51B, 51C, 51D, 51E, the
' contribution 52 and concept 53. Every method returns no value: results land in the Total (and
' sometimes Saldo) of collection entries, captured Cap1–Cap3 values override computed ones, and
' each method reads totals of other concepts (PGR1, PGR3, 30, 21, 45, day counts) that must
' already hold this period's values. Exceptions are caught per method, shown in a message box and
' swallowed, leaving any totals already written in place.
Imports ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONEXIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

'-----------------------------------------------------------------------------
'   Formulas de conceptos de nomina
'-----------------------------------------------------------------------------

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

#Region "NOMINA CFDI"

    ''' <summary>
    ''' Projects the month's taxable income and looks up tax and credit for that monthly base. It
    ''' subtracts what belongs to other periods to obtain this period's IMP1 and CRED, then routes
    ''' IMP1 − CRED to 51 when positive or to 51A when negative. It writes IMP1, CRED, SUBS, 51 and
    ''' 51A in mCONCEPTOS; mANUALES is only read, for month accumulations (AcumuladoMensual).
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Dim LimiteInferior, CuotaFija, Excedente, Exento As Double
        Dim CompensacionNeta As Double
        Dim sLimiteInferior, sCuotaFija, sExcedente, sCreditoFija As Double

        Dim ImpuestoPeriodo As Double
        Dim ISPT_SA As Double
        Dim ISPT1 As Double
        Dim CREDITO_SA As Double
        Dim CRED1 As Double
        Dim RANGO_SA As Double
        Dim RANGO1 As Double
        Dim IMPUESTO_SA As CLS_TABLAS_IMPUESTOS
        Dim SUBSIDIO_SA As CLS_TABLAS_IMPUESTOS
        Dim CREDITO As CLS_TABLAS_IMPUESTOS
        Dim PGRAVADO_SA As Double

        Dim diasMes As Integer
        Dim diasPeriodo As Integer
        Dim numDiasMes As Integer
        Dim numDiasPeriodo As Integer
        Dim diasProyectados As Integer
        Dim IncapacidadesAcumuladasMes As Integer
        Dim IncapacidadesPeriodo As Integer

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            'Calculo de acumulados del mes
            diasMes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' Days of this period are the sum of the DVIG, SEPD and DVAC totals; numDiasMes adds
            ' the month accumulations of the same three concepts.
            numDiasPeriodo = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            numDiasMes = numDiasPeriodo + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            ' This is the same three accumulations without the current period; it is zero only
            ' when no earlier period of the month recorded any of those days, which is the test
            ' used for the proration further down.
            IncapacidadesAcumuladasMes = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            ' Flooring at 1 keeps the projection below from going negative: with diasMes = 1 the
            ' projected days are (1 − 1) × diasPeriodo = 0. For example, SecuenciasMes 2 and
            ' SecuenciaActual 2 give 2 − 2 + 1 = 1.
            If diasMes <= 0 Then diasMes = 1
            ' Only the exact category SEMANAL uses 7 days; any other category, whatever its
            ' length, uses 15.
            diasPeriodo = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' diasMes includes the current period, which is already paid in PGR1, so only the
            ' remaining periods are projected. With 2 periods in the month and the first
            ' one running, 1 × 15 = 15 days are projected at the daily salary. In the
            ' month-end period nothing is projected and only real accumulations count.
            diasProyectados = IIf(PERIODO.IsMesFin, 0, (diasMes - 1) * diasPeriodo)
            numDiasMes = PERIODO.SecuenciasMes * diasPeriodo

            ''Calculo de ISPT Acumulado en el Mes y Primera Qna,Sem
            ISPT_SA = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + TRABAJADOR.SueldoDiario * diasProyectados
            ISPT1 = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual

            Dim enviar_negativos As Boolean = False
            ' Tax and credit are only computed when this period has positive PGR1; zero or
            ' negative PGR1 zeroes IMP1, CRED and SUBS in the Else branch.
            If CONCEPTOS("PGR1").Total > 0 Then

                ' Each lookup returns the table row whose range contains the projected monthly
                ' base; IMPUESTO_SA and CREDITO are reassigned later for the unprojected base, so
                ' their meaning depends on which step is running.
                IMPUESTO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_SA)
                SUBSIDIO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_SA)
                CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_SA)

                'Déficit o Superavit
                LimiteInferior = IMPUESTO_SA.LimiteInferior
                CuotaFija = IMPUESTO_SA.CuotaFija
                Excedente = IMPUESTO_SA.Excedente / 100
                ''Credito Fiscal
                sCreditoFija = CREDITO.CuotaFija

                ' Tax is (base − lower limit) × marginal rate + fixed fee, with Excedente already
                ' turned from a percentage into a fraction. For example, base 10000, limit 9000,
                ' 20 percent and fee 1000 give 1000 × 0.20 + 1000 = 1200.
                ISPT_SA = (ISPT_SA - LimiteInferior) * Excedente + CuotaFija
                CREDITO_SA = sCreditoFija
                RANGO_SA = ISPT_SA - CREDITO_SA
                RANGO1 = ANUALES("IMP1").AcumuladoMensual - ANUALES("CRED").AcumuladoMensual

                ' A positive projected tax net of credit sets enviar_negativos, which later
                ' decides how a negative month-end result is adjusted.
                If RANGO_SA > 0 Then
                    enviar_negativos = True
                End If

                'CALCULO DEL MES PARA 1ra Qna / SEM
                If Not PERIODO.IsMesFin Then
                    IMPUESTO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT1)
                    SUBSIDIO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT1)
                    CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT1)

                    'Déficit o Superavit
                    LimiteInferior = IMPUESTO_SA.LimiteInferior
                    CuotaFija = IMPUESTO_SA.CuotaFija
                    Excedente = IMPUESTO_SA.Excedente / 100

                    ISPT1 = (ISPT1 - LimiteInferior) * Excedente + CuotaFija
                    ImpuestoPeriodo = ISPT_SA - ISPT1

                    ''Credito Fiscal
                    CRED1 = CREDITO.CuotaFija
                    CompensacionNeta = sCreditoFija - CRED1

                Else
                    ' At month end diasProyectados is 0, so ISPT_SA is the tax on real month
                    ' income, and the period receives only the balance left after the IMP1 and
                    ' CRED already accumulated in earlier periods.
                    ImpuestoPeriodo = ISPT_SA - ANUALES("IMP1").AcumuladoMensual
                    CompensacionNeta = sCreditoFija - ANUALES("CRED").AcumuladoMensual
                End If

                CONCEPTOS("IMP1").Total = ImpuestoPeriodo
                CONCEPTOS("CRED").Total = CompensacionNeta

                ' SUBS is always zeroed in this method once PGR1 is positive.
                CONCEPTOS("SUBS").Total = 0

                'Excepciones Capturadas
                If CONCEPTOS("IMP1").Capturado Then
                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If

                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If

            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            ' When no DVIG, SEPD or DVAC days were accumulated earlier in the month, IMP1 and CRED
            ' are prorated by days. For example, with 2 quincenas numDiasMes is 2 × 15 = 30, so an
            ' IMP1 of 600 with 15 period days becomes 600 / 30 × 15 = 300.
            If IncapacidadesAcumuladasMes = 0 Then
                'Opcion 2 de calculo
                'se divide el total del mes * dias pagados en la primera quincena 
                'es mas lento el proceso pero si llega hacer un calculo exacto aunque
                'no paguen dias de incapacidades.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / numDiasMes * numDiasPeriodo
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / numDiasMes * numDiasPeriodo
                'Fin de Opcion 2
            End If

            ''Calculo del Concepto 
            CompensacionNeta = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ''Grava
            If CompensacionNeta > 0 Then
                ' A positive net at month end is adjusted by payroll type: type "6" prorates it by
                ' days. Any other type keeps it when both 51 and 51A already have month
                ' accumulations, and otherwise subtracts the 51A accumulated in the month.
                If PERIODO.IsMesFin Then
                    If PERIODO.TipoNomina.ToString.Trim = "6" Then
                        ''Calculo DIRECTO
                        CompensacionNeta = CompensacionNeta / numDiasMes * numDiasPeriodo 'Opcion 2 de calculo
                    Else
                        ''Calculo INVERSO
                        If ANUALES("51").AcumuladoMensual <> 0 And ANUALES("51A").AcumuladoMensual <> 0 Then
                            ''Si ya existen los conceptos continua con hasta terminar el mes
                            CompensacionNeta = CompensacionNeta
                        Else
                            CompensacionNeta = CompensacionNeta - ANUALES("51A").AcumuladoMensual
                        End If
                    End If
                End If
                ' Only one of 51 and 51A carries a value for the period; the other is cleared. A
                ' net of exactly zero takes neither branch, so both keep whatever totals they held
                ' before.
                CONCEPTOS("51").Total = CompensacionNeta
                CONCEPTOS("51A").Total = 0

                'Exento
            ElseIf CompensacionNeta < 0 Then
                ' Negative results are only adjusted at month end. If the projected month was a
                ' positive tax, type "6" prorates and other types keep the value unchanged;
                ' otherwise the 51 accumulated in the month is subtracted as well (type "6" then
                ' also prorates).
                If PERIODO.IsMesFin Then
                    If enviar_negativos = True Then
                        If PERIODO.TipoNomina.ToString.Trim = "6" Then
                            'BONOS
                            CompensacionNeta = CompensacionNeta / numDiasMes * numDiasPeriodo
                        Else
                            'SUELDO
                            CompensacionNeta = CompensacionNeta
                        End If
                    Else
                        If PERIODO.TipoNomina.ToString.Trim = "6" Then
                            'BONOS
                            CompensacionNeta = CompensacionNeta - ANUALES("51").AcumuladoMensual
                            ' For example, a net of −200 with 100 of 51 already accumulated, 30
                            ' month days and 15 period days gives (−200 − 100) / 30 × 15 = −150.
                            CompensacionNeta = CompensacionNeta / numDiasMes * numDiasPeriodo 'Opcion 2 para el calculo mensual del calculo
                        Else
                            'SUELDOS
                            If ANUALES("51").AcumuladoMensual <> 0 And ANUALES("51A").AcumuladoMensual <> 0 Then
                                ''Si ya existen los conceptos continua con hasta terminar el mes
                                CompensacionNeta = CompensacionNeta
                            Else
                                CompensacionNeta = CompensacionNeta - ANUALES("51").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = CompensacionNeta
            End If

            'Excepciones de exento y gravado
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

            ' These final overrides use Cap1 alone, even when it is zero, and replace the
            ' Cap1–Cap3 cascade applied earlier. They run after 51 and 51A were derived, so they
            ' change IMP1 and CRED without changing 51 or 51A.
            If CONCEPTOS("IMP1").Capturado Then
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
            End If
            If CONCEPTOS("CRED").Capturado Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            End If
        Catch ex As Exception
            ' The message carries the worker key; totals written before the exception remain in
            ' the collection.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Converts period earnings to a daily rate, scales it to DiasProyecta days to find monthly
    ''' tax, subsidy and credit, and scales each back to the period's days. The net IMP1 − (SUBS +
    ''' CRED) then goes to 51 or 51A. The captured values of PGR1, IMP1, CRED, 51 and 51A override
    ''' the computed ones along the way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim dtPrimas As DataTable
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim ImpuestoPeriodo As Double
        Dim SubsidioPeriodo As Double
        Dim CreditoPeriodo As Double
        Dim BaseGravableAcumulada As Double

        'Subsidio al Empleo
        Dim sLimiteInferior As Double
        Dim sCuotaFija As Double
        Dim sExcedente As Double
        Dim SubsidioServicioCalculado As Double
        'Credito Fiscal
        Dim sCreditoFija As Double
        Dim CreditoServicioCalculado As Double

        Dim DiasTotales As Double
        Dim BaseGravableTotal As Double
        Dim BaseGravablePeriodo As Double

        Dim PrimerTramo As Double
        Dim PrimerTramoServicio As Double
        Dim ISPTServicioCalculado As Double
        Dim DiasProyecta As Double


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            'Proyeccion de dias.
            DiasProyecta = gPARAMS02.DiasProyecta
            DiasProyecta = 30.4166

            ''Calculo Total sin Redondeos
            DiasTotales = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' For example, PGR1 5000 over 15 days scaled to 30.4166 days gives 333.33 × 30.4166 ≈
            ' 10138.9. A DiasTotales of zero does not raise an error in Double division; it yields
            ' Infinity or NaN.
            BaseGravableTotal = (CONCEPTOS("PGR1").Total / DiasTotales) * DiasProyecta

            ' A nonzero Cap1, Cap2 or Cap3 of PGR1 is written back into PGR1's own Total, so later
            ' readers of PGR1 see the captured amount, and the monthly base is recomputed from it.
            ' The Capturado flag is not checked here.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                BaseGravableTotal = (CONCEPTOS("PGR1").Total / DiasTotales) * DiasProyecta
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                BaseGravableTotal = (CONCEPTOS("PGR1").Total / DiasTotales) * DiasProyecta
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                BaseGravableTotal = (CONCEPTOS("PGR1").Total / DiasTotales) * DiasProyecta
            End If

            'Tablas de Impuestos
            Dim IMPUESTO_SA As CLS_TABLAS_IMPUESTOS
            Dim SUBSIDIO_SA As CLS_TABLAS_IMPUESTOS
            Dim CREDITO As CLS_TABLAS_IMPUESTOS

            'Resultado de impuesto proyectado
            IMPUESTO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravableTotal)
            SUBSIDIO_SA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravableTotal)
            CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravableTotal)
            'Déficit o Superavit
            LimiteInferior = IMPUESTO_SA.LimiteInferior
            CuotaFija = IMPUESTO_SA.CuotaFija
            Excedente = IMPUESTO_SA.Excedente / 100
            sLimiteInferior = SUBSIDIO_SA.LimiteInferior
            sCuotaFija = SUBSIDIO_SA.CuotaFija
            sExcedente = SUBSIDIO_SA.Excedente / 100
            sCreditoFija = CREDITO.CuotaFija

            ISPTServicioCalculado = (BaseGravableTotal - LimiteInferior) * Excedente + CuotaFija
            ' Monthly tax is scaled back by DiasTotales / DiasProyecta. For example, 1200 of
            ' monthly tax over 15 days gives 1200 / 30.4166 × 15 ≈ 591.8.
            CONCEPTOS("IMP1").Total = (ISPTServicioCalculado / DiasProyecta) * DiasTotales

            'Excepciones Capturadas
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            'Subsidio al Empleo
            PrimerTramo = (BaseGravableTotal - sLimiteInferior) * Excedente
            ' Subsidy is multiplied by gPARAMS02.FactorSubcidio before being scaled to the
            ' period's days. SUBN keeps the part the factor removed: with a factor of 0.8, SUBN is
            ' the remaining 20 percent of the unfactored subsidy.
            SubsidioServicioCalculado = (PrimerTramo * sExcedente + sCuotaFija) * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = (SubsidioServicioCalculado / DiasProyecta) * DiasTotales

            'NO utilizado
            CONCEPTOS("SUBN").Total = ((PrimerTramo * sExcedente + sCuotaFija) - SubsidioServicioCalculado) / DiasProyecta * DiasTotales

            'Credito Fiscal
            CONCEPTOS("CRED").Total = (sCreditoFija / DiasProyecta) * DiasTotales

            'Excepciones Capturadas Credito
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            'Valor de la BaseGravable del Periodo
            BaseGravablePeriodo = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            ' The net is computed after the IMP1 and CRED captures. A positive net goes to 51;
            ' zero or negative goes to 51A, so a net of exactly 0 still clears 51.
            If BaseGravablePeriodo > 0 Then
                CONCEPTOS("51").Total = BaseGravablePeriodo
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = BaseGravablePeriodo
            End If

            'Excepciones de exento y gravado
            If CONCEPTOS("51").Capturado Then
                ' A captured 51 does not clear 51A here. The 51A override that follows applies its
                ' Cap cascade whether or not 51A is flagged as captured.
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
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51B as tax on extra income from concepts 30 and 21, each only when its Reglamento
    ''' is 86. The tax on salary alone is compared with the tax on salary plus a monthly share of
    ''' the extra, and the difference per unit of that share is applied to the whole extra amount.
    ''' In some special periods this method also clears the other tax concepts.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim Base As Double
        Dim Extra As Double
        Dim Total As Double
        Dim Diferencia As Double
        Dim ExtraDiario As Double
        Dim DiasProyecta As Double

        Dim ImpuestoPeriodo As Double
        Dim ImpuestoExtra As Double
        Dim ImpuestoVacaciones As Double
        Dim BaseBruto As Double
        Dim ExtraBruto As Double

        Dim iSalud As New CLS_IMPUESTOS
        Dim iTotal As New CLS_IMPUESTOS
        Dim iExtra As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS
            DiasProyecta = gPARAMS02.DiasProyecta

            ' The monthly salary base and its tax in iSalud are the reference that both
            ' extra-income differences are measured against.
            Base = mTRABAJADOR.SueldoDiario * DiasProyecta
            iSalud.CalculoReglamento113SinSubsEmp_(Base)

            '#### IMSS
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
                Exit Function
            End If

            '##### ISPT
            If CONCEPTOS("30").Reglamento = 86 Then
                If CONCEPTOS("51B").Capturado Then
                    ImpuestoPeriodo = CONCEPTOS("51B").Cap1
                Else
                    ' For example, an extra of 12000 with no exempt part and DiasProyecta 30.4
                    ' gives 12000 / 365 × 30.4 ≈ 999.45. If the tax difference is 200, the rate is
                    ' ≈ 0.2001 and the period tax ≈ 2401.3.
                    Extra = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    ExtraDiario = Extra / 365 * DiasProyecta
                    Total = Base + ExtraDiario
                    iTotal.CalculoReglamento113SinSubsEmp_(Total)

                    ' El impuesto que me queda por pagar es
                    Diferencia = iTotal.ISPT - iSalud.ISPT
                    ' The guard keeps a zero extra from producing 0 / 0 = NaN in Double division;
                    ' the tax on concept 30 is 0 instead.
                    If Not ExtraDiario = 0 Then
                        ImpuestoExtra = Diferencia / ExtraDiario
                        ImpuestoPeriodo = Extra * ImpuestoExtra
                    Else
                        ImpuestoPeriodo = 0
                    End If

                    ' If either 890Z or 590Z is captured and either has a nonzero Cap1, the tax on
                    ' concept 30 is dropped; vacation tax from concept 21 is not affected.
                    If (CONCEPTOS("890Z").Capturado Or CONCEPTOS("590Z").Capturado) And (CONCEPTOS("890Z").Cap1 <> 0 Or CONCEPTOS("590Z").Cap1 <> 0) Then
                        ImpuestoPeriodo = 0
                    End If
                End If
            Else
                ImpuestoPeriodo = 0
            End If

            '##### Impuesto Vacaciones
            If CONCEPTOS("21").Reglamento = 86 Then
                ' This applies the same marginal method to concept 21 net of EX21, with its own
                ' monthly share, compared against the same salary-only tax.
                ExtraBruto = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                ExtraDiario = ExtraBruto / 365 * 30.4
                BaseBruto = Base + ExtraDiario
                iExtra.CalculoReglamento113SinSubsEmp_(BaseBruto)

                '''''''' impuesto que me queda por pagar ''''''''
                Diferencia = iExtra.ISPT - iSalud.ISPT
                If Not ExtraDiario = 0 Then
                    ImpuestoExtra = Diferencia / ExtraDiario
                    ' Multiplicando por 365 debe ser exactamente la diferencia de ISPT en el sueldo
                    ImpuestoVacaciones = ExtraBruto * ImpuestoExtra
                Else
                    ImpuestoVacaciones = 0
                End If
            Else
                ImpuestoVacaciones = 0
            End If

            ' 51B is the sum of both parts; each part is 0 when its concept's Reglamento is not
            ' 86.
            CONCEPTOS("51B").Total = ImpuestoPeriodo + ImpuestoVacaciones

            ' For a period that is IsEspecial but not IsEspecial2, 51, 51A, IMP1 and CRED are
            ' cleared, so 51B is the only tax left from this method.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C either from its capture or by applying an effective tax rate to PGR3. The rate is
    ''' the tax on a month of daily salary divided by that same base, with the month being the
    ''' calendar month of the period's FechaInicial.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim diasPeriodo As Integer

        Dim baseTotal As Double
        Dim impuesto As Double
        Dim tasaImpuesto As Double = 0

        Dim iBase As New CLS_IMPUESTOS

        Try
            Dim cpto As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' When captured, the first nonzero of Cap1, Cap2 and Cap3 is used; all zero sets 51C
            ' to 0 instead of computing it.
            If cpto.Capturado Then
                If cpto.Cap1 <> 0 Then
                    cpto.Total = cpto.Cap1
                ElseIf cpto.Cap2 <> 0 Then
                    cpto.Total = cpto.Cap2
                ElseIf cpto.Cap3 <> 0 Then
                    cpto.Total = cpto.Cap3
                Else
                    cpto.Total = 0
                End If
            Else
                Dim tRANGO As Double
                ' For example, a daily salary of 500 in a 31-day month gives a base of 15500. An
                ' ISPT of 2000 gives a rate of about 0.129, so a PGR3 of 3000 yields about 387.1.
                diasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                baseTotal = mTRABAJADOR.SueldoDiario * diasPeriodo

                iBase.CalculoReglamento113_(baseTotal)
                ' A zero daily salary makes the base 0, and the division then gives no finite
                ' rate.
                tasaImpuesto = iBase.ISPT / baseTotal

                tRANGO = mCONCEPTOS("PGR3").Total
                impuesto = tRANGO * tasaImpuesto
                cpto.Total = impuesto
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into other concepts: a negative Cap1 becomes a positive 890Z
    ''' total and a positive Cap1 becomes a 590Z total, replacing what they held. For example, −250
    ''' sets 890Z to 250. 51D is then fully reset, so a second call in the same run changes nothing.
    ''' Only Cap1 is read; Cap2 and Cap3 are cleared unused.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim M As CLS_CONCEPTO = mCONCEPTOS("51D")

            If M.Capturado Then

                If M.Cap1 <> 0 Then
                    If M.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = M.Cap1 * -1
                    ElseIf M.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = M.Cap1
                    End If
                End If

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
    ''' The first nonzero of Cap1, Cap2 and Cap3 replaces 51B's total without checking Capturado;
    ''' when all are zero the total computed elsewhere stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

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
    ''' Applies balances kept for 51C when the concept is not captured. Each balance row adds its
    ''' discount to the total while the balance exceeds it, or the whole remaining balance
    ''' otherwise. For example, balance 1000 and discount 300 add 300 and leave 700; balance 200 and
    ''' discount 300 add 200 and leave 0.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim BaseGrav As Double

        Try
            If Not mCONCEPTOS("51C").Capturado Then
                'Si se trata de un saldo como estos en el recibo, 
                'se puede aplicar solo una vez y el total es el menor al valor en 51A/51
                If mSALDOS IsNot Nothing Then
                    For Each SALDO As CLS_SALDOS In mSALDOS
                        If SALDO.ClaveConcepto = "51C" Then
                            BaseGrav = SALDO.Saldo - SALDO.Descuento
                            With mCONCEPTOS("51C")
                                ' Total is accumulated with +=, so it builds on whatever 51C
                                ' already held, and with several matching rows each one adds.
                                ' Saldo is overwritten, so it ends with the last row's remainder;
                                ' a balance equal to the discount leaves 0.
                                .Total += IIf(BaseGrav > 0, SALDO.Descuento, SALDO.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(BaseGrav > 0, BaseGrav, 0)
                            End With
                        End If
                    Next
                End If
            Else
                ' When captured, only Cap1 counts: a nonzero Cap1 becomes the total and a zero
                ' Cap1 sets 51C to 0.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 replaces 51E's total; without one, the total is
    ''' left as it was.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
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


    ''' <summary>
    ''' Computes contribution 52 from the worker's integrated salary, day counts taken from the
    ''' period's day concepts, and percentage rates read from the dbPORCIMSS row in force at the
    ''' period start. Five components are summed: one on the salary above three times vFactor, two
    ''' on the full salary, and two on a salary capped at a multiple of vFactor. Workers at or below
    ''' SalarioMinimoDf have the sum written to PCOSM instead of 52.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Dim CONCEPTO As CLS_CONCEPTO

        Dim SalarioIntegrado As Double
        Dim vFactor As Double
        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double

        Dim prima_cpt, prima_pdt, prima_crpt As Double
        Dim prima_ivt, prima_cvt As Double

        Dim ct_Patronal_Prima As Double
        Dim ct_Obrero_Prima As Double
        Dim ct_Patronal_CV As Double
        Dim ct_Obrero_CV As Double

        Dim ct_Patronal_Pens_Sal_Imss As Integer
        Dim ct_Obrero_Pens__ As Double
        Dim ct_Obrero_Pens_Sob_Imss As Integer

        Dim no_days_mes_ignora_incap As Double

        Dim dias_mes As Double
        Dim numDiasMes, numDiasPeriodo, cantDiasPagImssTotal As Double

        'Para sumar incapacidad que puede respetarse diferente a las pagadas por el SUA
        Dim diasPagImss As Double
        Dim diasIvDias As Double
        Dim diasImssDias As Double

        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' vFactor is the UMA daily value only when AplicaUma is exactly "SI"; any other text,
            ' including lower case, uses SalarioMinimoDf.
            vFactor = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vFactorInfonavit As Double = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Recalcular el numero de dias del mes de acuerdo al numero de dias del periodo de 5 a 7
            dias_mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            cantDiasPagImssTotal = ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASP").AcumuladoMensual
            cantDiasPagImssTotal = cantDiasPagImssTotal - (ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)


            If numDiasPeriodo >= 7 Then
                cantDiasPagImssTotal = cantDiasPagImssTotal - 7

            Else
                cantDiasPagImssTotal = 0
            End If
            ' Despite its name, DIAST holds the period's DAUS total. It is subtracted a second
            ' time for the ivt and cvt day counts below, on top of the DIAST concept itself.
            Dim DIAST As Double = CONCEPTOS("DAUS").Total
            Dim cantDiasPagImssPrd As Double = cantDiasPagImssTotal + DIAST
            cantDiasPagImssPrd = IIf(cantDiasPagImssPrd < 0, 0, cantDiasPagImssPrd)
            cantDiasPagImssPrd = 0


            ' The paid-days base sums the period totals of eight day concepts; the incapacity and
            ' absence concepts are subtracted from it afterwards.
            diasIvDias = CONCEPTOS("DNOM").Total _
                        + CONCEPTOS("DVAC").Total _
                        + CONCEPTOS("DPEND").Total _
                        + CONCEPTOS("DIASC").Total _
                        + CONCEPTOS("SEPD").Total _
                        + CONCEPTOS("DFXV").Total _
                        + CONCEPTOS("DPXP").Total _
                        + CONCEPTOS("DIASZ").Total

            no_days_mes_ignora_incap = 0
            If dias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                no_days_mes_ignora_incap = 1
            End If

            CONCEPTO = mCONCEPTOS("52")


            '########################################################################################################

            'PRIMA Y DIAS PAGADOS
            diasImssDias = diasIvDias - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            ' cpt, pdt and crpt get the same count: base days minus DINCAP, DIASM and DIAST, while
            ' ivt and cvt also subtract DAUS. For example, 15 base days with 2 DINCAP and 1 DAUS
            ' give 13 and 12.
            cpt = diasImssDias

            diasImssDias = diasIvDias - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            pdt = diasImssDias

            diasImssDias = diasIvDias - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            crpt = diasImssDias

            diasPagImss = diasIvDias - DIAST - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            ivt = diasPagImss

            diasPagImss = diasIvDias - DIAST - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            cvt = diasPagImss

            'CALCULO DE LA PRIMA
            If CONCEPTO.Capturado Then
                ' A captured 52 takes Cap1 and exits before any rate lookup, leaving PCOSM and 52A
                ' untouched.
                CONCEPTO.Total = CONCEPTO.Cap1
                Exit Function
            End If


            SalarioIntegrado = TRABAJADOR.SueldoIntegrado

            ' This takes the newest row dated no later than the period's start. With no row, all
            ' rates stay 0 and every branch yields 0.
            Dim rows() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rows.Length > 0 Then
                Dim row As DataRow = rows(0)
                ' Null columns become 0. The cvst and ivst multiples are stored in Integer
                ' variables, so any fractional multiple is rounded on conversion.
                ct_Patronal_Prima = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                ct_Obrero_Prima = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                ct_Obrero_Pens__ = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                ct_Patronal_CV = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                ct_Obrero_CV = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                ct_Patronal_Pens_Sal_Imss = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                ct_Obrero_Pens_Sob_Imss = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
            End If

            ' Only the salary above three times vFactor is charged, and a negative excess is
            ' floored at 0. For example, a salary of 500 with vFactor 100 charges 200, which at 10
            ' percent over 13 days gives 260.
            prima_cpt = (SalarioIntegrado - vFactor * 3) * (ct_Patronal_Prima / 100) * cpt
            If prima_cpt < 0 Then prima_cpt = 0

            prima_pdt = SalarioIntegrado * (ct_Obrero_Prima / 100) * pdt
            prima_crpt = SalarioIntegrado * (ct_Obrero_Pens__ / 100) * crpt

            ' The ivt component charges the lower of the integrated salary and ivst × vFactor. For
            ' example, ivst 25 and vFactor 100 cap the salary at 2500, so a salary of 3000 is
            ' charged as 2500.
            If TRABAJADOR.SueldoIntegrado >= ct_Obrero_Pens_Sob_Imss * vFactor Then
                prima_ivt = vFactor * ct_Obrero_Pens_Sob_Imss * (ct_Patronal_CV / 100) * ivt
            Else
                prima_ivt = TRABAJADOR.SueldoIntegrado * (ct_Patronal_CV / 100) * ivt
            End If

            ' The cvt component is capped the same way, using the cvst multiple instead.
            If TRABAJADOR.SueldoIntegrado >= ct_Patronal_Pens_Sal_Imss * vFactor Then
                prima_cvt = vFactor * ct_Patronal_Pens_Sal_Imss * (ct_Obrero_CV / 100) * cvt
            Else
                prima_cvt = TRABAJADOR.SueldoIntegrado * (ct_Obrero_CV / 100) * cvt
            End If

            If prima_cpt < 0 Then prima_cpt = 0


            ' Comparing the daily salary (not the integrated one) with SalarioMinimoDf decides the
            ' destination. At or below the minimum, 52 is 0 and the sum goes to PCOSM; above it,
            ' 52 gets the sum and 52A is cleared, while PCOSM is left as it was.
            If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                CONCEPTOS("52").Total = 0
                CONCEPTOS("PCOSM").Total = prima_cpt + prima_pdt + prima_crpt + prima_ivt + prima_cvt
            Else
                CONCEPTOS("52").Total = prima_cpt + prima_pdt + prima_crpt + prima_ivt + prima_cvt

                CONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 53 writes Cap1 into both 53 and 45, overriding 45. Otherwise 53 copies 45's
    ''' total, so 45 must already be computed for the period.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                CONCEPTOS("45").Total = CONCEPTOS("53").Cap1

            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
