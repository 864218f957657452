' Computes the withholding and its adjustment concepts for one worker and writes the results into
' the worker's concept collection by key, such as "IMP1", "CRED", "51", "51A", "51B", "51C", "51D"
' and "51E". Each routine reads period data, the worker's daily salary, current concept totals
' and, in some routines, monthly accumulations in the annual collection. Monthly rates come from
' tax tables 113, 114 and 115, looked up by an income figure. Captured amounts (Cap1, Cap2, Cap3)
' override calculated totals. Errors are caught and shown in a message box, so a failure leaves
' the concepts partly updated and the caller is not told.
Option Strict Off
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Core.System.Data
Imports Core.System.Data.Types
Imports Core.System.XML
Imports Core.System.Text
Imports Nomina.NE.BO
Imports DALSOFT.DataAccessLayer
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Nomina
Imports Nomina.Presentacion
Imports Nomina.NCalculos
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region "ISPT"

    ''' <summary>
    ''' Projects the monthly taxable income, taxes it with the table 113 formula and spreads the
    ''' result over the periods still left in the month. The IMP1 and CRED totals are netted into
    ''' concept "51" when positive or "51A" when negative, and captured values for 51 and 51A are
    ''' applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim tTrabajador As CLS_TRABAJADORc
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS
        Dim tAnuales As CLS_COLLECTION_CONCEPTOS
        Dim tPeriodo As CLS_PERIODO

        Dim tTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim tTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim tTablaImpuestos115 As CLS_TABLAS_IMPUESTOS

        Dim tDiasMes As Double
        Dim tDiasPeriodo As Integer
        Dim tDias78 As Double
        Dim tDiasTotales As Double
        Dim tDiasMesTotal As Integer

        Dim tPercAcum As Integer
        Dim tISPTAcum As Double

        'Proyeccion
        Dim tPercPESOS As Double
        Dim tPercProyectado As Double
        Dim tImpuestoProyectado As Double

        Dim tLimiteInferior As Double
        Dim tExcedente As Double
        Dim tCuotaFija As Double
        Dim tFactor As Double

        'Manejo de Errores
        Try

            tTrabajador = mTRABAJADOR
            tConceptos = mCONCEPTOS
            tPeriodo = mPERIODO
            tAnuales = mANUALES


            ' Counts the sequences left in the month, including the current one. With
            ' SecuenciasMes 4 and SecuenciaActual 2 this gives 3, and it is clamped to at least 1.
            tDiasMes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If tDiasMes <= 0 Then
                tDiasMes = 1
            End If

            'Obtiene DiasPeriodo
            tDiasPeriodo = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

            'Verifica si la secuencia actual es la ultima del mes, 
            '- Si es la ultima entonces pone los DiasTotales y DiasRestantes a cero
            '- Si no, Calcula los dias que le faltan de proyectar por descontar 
            tDias78 = IIf(mPERIODO.IsMesFin, 0, tDiasMes * tDiasPeriodo)
            ' Leaves out the current period so that only the periods after it are projected. For a
            ' weekly period with 3 sequences left this gives 3*7-7 = 14 days, while tDiasTotales
            ' is 21 and tDiasMesTotal is 4*7 = 28.
            If tDias78 > 0 Then tDias78 -= tDiasPeriodo

            'Calcula los dias totales de la proyeccion
            tDiasTotales = IIf(mPERIODO.IsMesFin, 0, tDiasMes * tDiasPeriodo)

            'Obtiene los dias totales del mes
            tDiasMesTotal = mPERIODO.SecuenciasMes * tDiasPeriodo

            tPercPESOS = tConceptos("DVIG").Total + tConceptos("SEPD").Total +
                         tConceptos("DVAC").Total

            ' tPercAcum is an Integer, so this Double sum is rounded to a whole number when it is
            ' stored.
            tPercAcum = tPercPESOS +
                        tAnuales("DVIG").AcumuladoMensual +
                        tAnuales("SEPD").AcumuladoMensual +
                        tAnuales("DVAC").AcumuladoMensual

            ' A captured PGR1 replaces the projection outright. Otherwise the projection is the
            ' current total, plus the month's accumulated PGR1, plus the daily salary for the
            ' remaining days (tDias78).
            If tConceptos("PGR1").Capturado Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                tPercProyectado = tConceptos("PGR1").Total
            Else
                tPercProyectado = tConceptos("PGR1").Total +
                                  tAnuales("PGR1").AcumuladoMensual +
                                  tTrabajador.SueldoDiario * tDias78
            End If

            'Si los perceptos son mayores a cero entonces calcula ISPT
            If tConceptos("PGR1").Total > 0 Then
                ' All three tables are looked up with the same projected income. Table 114 is not
                ' used further in this routine.
                tTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tPercProyectado)
                tTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tPercProyectado)
                tTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tPercProyectado)

                If tConceptos("IMP1").Capturado Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                Else
                    tLimiteInferior = tTablaImpuestos113.LimiteInferior
                    tCuotaFija = tTablaImpuestos113.CuotaFija
                    tExcedente = tTablaImpuestos113.Excedente / 100
                    ' Worked example: projection 10000, lower limit 8000, excess rate 20% and
                    ' fixed fee 500 give (10000-8000)*0.20+500 = 900.
                    tImpuestoProyectado = (tPercProyectado - tLimiteInferior) * tExcedente + tCuotaFija

                    ' At month end the tax still owed for the month is charged (projected minus
                    ' accumulated IMP1). Before month end the figure is scaled by
                    ' tPercPESOS/tDiasTotales. For example, (900-300)/21*7 = 200.
                    If mPERIODO.Categoria = "SEMANAL" Then
                        If mPERIODO.IsMesFin Then
                            If tPercAcum + tPercPESOS = 0 Then
                                tConceptos("IMP1").Total = 0
                            Else
                                tConceptos("IMP1").Total = tImpuestoProyectado - tAnuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If tPercAcum + tPercPESOS = 0 Then
                                tConceptos("IMP1").Total = 0
                            Else
                                ' tDiasTotales cannot be zero here: outside month end it is
                                ' tDiasMes*tDiasPeriodo, with tDiasMes at least 1.
                                tConceptos("IMP1").Total = (tImpuestoProyectado - tAnuales("IMP1").AcumuladoMensual) / tDiasTotales * tPercPESOS
                            End If
                        End If
                    End If

                    If mPERIODO.Categoria = "QUINCENAL" Then
                        If mPERIODO.IsMesFin Then
                            If tPercAcum + tPercPESOS = 0 Then
                                tConceptos("IMP1").Total = 0
                            Else
                                tConceptos("IMP1").Total = tImpuestoProyectado - tAnuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If tPercAcum + tPercPESOS = 0 Then
                                tConceptos("IMP1").Total = 0
                            Else
                                ' Unlike the weekly branch, the quincenal branch before month end
                                ' does not subtract the accumulated IMP1 before prorating.
                                tConceptos("IMP1").Total = tImpuestoProyectado / tDiasTotales * tPercPESOS
                            End If
                        End If
                    End If
                End If

                If tConceptos("CRED").Capturado Then
                    tConceptos("CRED").Total = tConceptos("CRED").Cap1
                Else
                    ' The fixed fee of table 115 is the monthly credit amount. It is prorated the
                    ' same way as IMP1, including the same difference between weekly and quincenal
                    ' periods.
                    tFactor = tTablaImpuestos115.CuotaFija
                    If tFactor > 0 Then
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                If tPercAcum + tPercPESOS = 0 Then
                                    tConceptos("CRED").Total = 0
                                Else
                                    tConceptos("CRED").Total = tFactor - tAnuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If tPercAcum + tPercPESOS = 0 Then
                                    tConceptos("CRED").Total = 0
                                Else
                                    tConceptos("CRED").Total = (tFactor - tAnuales("CRED").AcumuladoMensual) / tDiasTotales * tPercPESOS
                                End If
                            End If
                        End If

                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If tPercAcum + tPercPESOS = 0 Then
                                    tConceptos("CRED").Total = 0
                                Else
                                    tConceptos("CRED").Total = tFactor - tAnuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If tPercAcum + tPercPESOS = 0 Then
                                    tConceptos("CRED").Total = 0
                                Else
                                    tConceptos("CRED").Total = tFactor / tDiasTotales * tPercPESOS
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no credit, any credit already accumulated this
                        ' month is reversed by a negative total of the same amount.
                        tConceptos("CRED").Total = 0
                        If tAnuales("CRED").AcumuladoMensual > 0 Then
                            tConceptos("CRED").Total = tAnuales("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                ' Without PGR1 income, no tax and no credit are produced for the period.
                tConceptos("IMP1").Total = 0
                tConceptos("CRED").Total = 0
            End If

            tISPTAcum = tConceptos("IMP1").Total - tConceptos("CRED").Total

            ' A net of exactly zero changes neither 51 nor 51A, so any values they already held
            ' are kept.
            If tISPTAcum > 0 Then
                tConceptos("51").Total = tISPTAcum
                tConceptos("51A").Total = 0
            ElseIf tISPTAcum < 0 Then
                tConceptos("51").Total = 0
                tConceptos("51A").Total = tISPTAcum
            End If

            'valida si no es la secuencia final y si el concepto 51A es distinto de cero
            If Not mPERIODO.IsMesFin And tConceptos("51A").Total <> 0 Then
                tConceptos("51").Total = 0
                tConceptos("51A").Total = 0
                tConceptos("CRED").Total = tConceptos("IMP1").Total
            End If

            'Valida si es la secuencia final y si el concepto 51A tiene importe
            If mPERIODO.IsMesFin And tConceptos("51A").Total < 0 Then
                ' At month end a negative balance is prorated by the days worked over the month's
                ' total days. Only the accumulated DVIG and SEPD are added to the current
                ' tPercPESOS; DVAC is not. For example, -280/28*21 = -210.
                tConceptos("51A").Total = tConceptos("51A").Total / tDiasMesTotal *
                                          (tAnuales("DVIG").AcumuladoMensual + tAnuales("SEPD").AcumuladoMensual + tPercPESOS)
            End If

            ' A captured 51 uses the first non-zero of Cap1, Cap2 and Cap3 and clears 51A. If all
            ' three are zero, the calculated 51 is kept.
            If tConceptos("51").Capturado Then
                If tConceptos("51").Cap1 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap1
                ElseIf tConceptos("51").Cap2 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap2
                ElseIf tConceptos("51").Cap3 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap3
                End If
                tConceptos("51A").Total = 0
            End If

            ' This check runs after the one for 51, so when both concepts are captured, 51A wins
            ' and 51 is zeroed.
            If tConceptos("51A").Capturado Then
                If tConceptos("51A").Cap1 <> 0 Then
                    tConceptos("51A").Total = tConceptos("51A").Cap1
                ElseIf tConceptos("51A").Cap2 <> 0 Then
                    tConceptos("51A").Total = tConceptos("51A").Cap2
                ElseIf tConceptos("51A").Cap3 <> 0 Then
                    tConceptos("51A").Total = tConceptos("51A").Cap3
                End If
                tConceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & tTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'Calculo de ISPT para el proceso: AGUINALDO, PARTICIPACION DE UTILIDADES y FINIQUITO 
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Taxes a lump-sum payment by converting it to a monthly income with a 30.4166-day factor.
        ' It looks up tables 113, 114 and 115 for that income and prorates each monthly figure
        ' back by the days in DNOM and DPEND. Its IMP1, SUBS, SUBN and CRED results are netted
        ' into 51 or 51A.
        Dim tTrabajador As CLS_TRABAJADORc
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS
        Dim tPeriodo As CLS_PERIODO
        Dim tdt As DataTable

        Dim tTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim tTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim tTablaImpuestos115 As CLS_TABLAS_IMPUESTOS

        Dim tDiasTotales As Double
        Dim tPercAcum As Double
        Dim tISPTAcum As Double

        'Proyeccion
        Dim tPercPESOS As Double
        Dim tImpuestoProyectado As Double

        Dim tLimiteInferior As Double
        Dim tExcedente As Double
        Dim tCuotaFija As Double
        Dim tLimiteInferior114 As Double
        Dim tExcedente114 As Double
        Dim tCuotaFija114 As Double
        Dim tCuotaFija115 As Double
        Dim tPercMes As Double
        Dim tDiasT As Double
        Dim tISPT26 As Double
        Dim tFactorISPT As Double

        'Manejo de Errores
        Try
            tTrabajador = mTRABAJADOR
            tConceptos = mCONCEPTOS
            tPeriodo = mPERIODO
            tDiasT = gPARAMS02.DiasProyecta
            tDiasT = 30.4166


            tPercPESOS = tConceptos("DNOM").Total + tConceptos("DPEND").Total
            ' Scales PGR1 to a monthly amount. For example, PGR1 3000 over 15 days gives
            ' 3000/15*30.4166 = 6083.32. tDiasT holds 30.4166 here.
            tPercMes = tConceptos("PGR1").Total / tPercPESOS * tDiasT '30.4166

            ' PGR1 overrides are taken from the first non-zero Cap field without checking
            ' Capturado. The monthly income is then recomputed from the overriding amount.
            If tConceptos("PGR1").Cap1 <> 0 Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                tPercMes = tConceptos("PGR1").Total / tPercPESOS * tDiasT '30.4166
            ElseIf tConceptos("PGR1").Cap2 <> 0 Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap2
                tPercMes = tConceptos("PGR1").Total / tPercPESOS * tDiasT '30.4166
            ElseIf tConceptos("PGR1").Cap3 <> 0 Then
                tConceptos("PGR1").Total = tConceptos("PGR1").Cap3
                tPercMes = tConceptos("PGR1").Total / tPercPESOS * tDiasT '30.4166
            End If
            tTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tPercMes)         'Buscar Tablas ISPT
            tTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tPercMes)
            tTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tPercMes)

            tLimiteInferior = tTablaImpuestos113.LimiteInferior
            tCuotaFija = tTablaImpuestos113.CuotaFija
            tExcedente = tTablaImpuestos113.Excedente / 100

            tImpuestoProyectado = (tPercMes - tLimiteInferior) * tExcedente + tCuotaFija
            ' Converts the monthly tax back to the payment's days: tax/30.4166*tPercPESOS.
            tConceptos("IMP1").Total = tImpuestoProyectado / tDiasT * tPercPESOS       '30.4166
            If tConceptos("IMP1").Capturado Then
                If tConceptos("IMP1").Cap1 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                ElseIf tConceptos("IMP1").Cap2 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap2
                ElseIf tConceptos("IMP1").Cap3 <> 0 Then
                    tConceptos("IMP1").Total = tConceptos("IMP1").Cap3

                End If
            End If

            tLimiteInferior114 = tTablaImpuestos114.LimiteInferior
            tCuotaFija114 = tTablaImpuestos114.CuotaFija
            tExcedente114 = tTablaImpuestos114.Excedente / 100
            ' The 114 amount is computed with the product of the 113 and 114 excess rates, then
            ' multiplied by gPARAMS02.FactorSubcidio. SUBS gets the factored share, and SUBN gets
            ' the remainder of the same unfactored amount. Both are prorated by
            ' tPercPESOS/30.4166, so SUBS+SUBN equals the full prorated 114 amount.
            tFactorISPT = ((tPercMes - tLimiteInferior114) * tExcedente * tExcedente114 + tCuotaFija114) * gPARAMS02.FactorSubcidio    'Buscar CTE Subsidio al Empleo
            tConceptos("SUBS").Total = tFactorISPT / tDiasT * tPercPESOS               '30.4166
            tConceptos("SUBN").Total = ((tPercMes - tLimiteInferior114) * tExcedente * tExcedente114 + tCuotaFija114 - tFactorISPT) / tDiasT * tPercPESOS      '30.4166

            tCuotaFija115 = tTablaImpuestos115.CuotaFija
            ' The 115 fixed fee is prorated in the same way and can be replaced by the first
            ' non-zero captured CRED value.
            tConceptos("CRED").Total = tCuotaFija115 / tDiasT * tPercPESOS              '30.4166

            If tConceptos("CRED").Cap1 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap1
            ElseIf tConceptos("CRED").Cap2 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap2
            ElseIf tConceptos("CRED").Cap3 <> 0 Then
                tConceptos("CRED").Total = tConceptos("CRED").Cap3
            End If


            ' Both SUBS and CRED are subtracted from IMP1. A result of zero or less goes to 51A,
            ' so a zero net clears both 51 and 51A.
            tISPT26 = (tConceptos("IMP1").Total - (tConceptos("SUBS").Total + tConceptos("CRED").Total))

            If tISPT26 > 0 Then
                tConceptos("51").Total = tISPT26
                tConceptos("51A").Total = 0
            Else
                tConceptos("51").Total = 0
                tConceptos("51A").Total = tISPT26
            End If
            ' The override for 51 applies only when 51 is captured. The override for 51A below
            ' applies whenever any of its Cap fields is non-zero, whether or not it is captured.
            If tConceptos("51").Capturado Then
                If tConceptos("51").Cap1 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap1
                ElseIf tConceptos("51").Cap2 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap2
                ElseIf tConceptos("51").Cap3 <> 0 Then
                    tConceptos("51").Total = tConceptos("51").Cap3

                End If
            End If

            If tConceptos("51A").Cap1 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap1
            ElseIf tConceptos("51A").Cap2 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap2
            ElseIf tConceptos("51A").Cap3 <> 0 Then
                tConceptos("51A").Total = tConceptos("51A").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & tTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 51B as the tax on the excess (total minus exempt part) of concepts "30" and
    ''' "21", when their Reglamento is 86. The rate used is the extra tax that a 30-day share of the
    ''' excess adds on top of 30 days of salary. At the end, special periods that are not
    ''' IsEspecial2 have their other withholding results cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS
        Dim tDiasPeriodo As Integer
        Dim tIngresoAnual As Double
        Dim tPorcentajeImpuesto As Double
        Dim tImpuestoReal As Double
        Dim tImpuestoReal21 As Double

        Dim tViejoImpuesto As New CLS_IMPUESTOS
        Dim tImpuesto113 As New CLS_IMPUESTOS
        Dim tImpuesto116 As New CLS_IMPUESTOS
        Dim tExcedenteAnual As Double
        Dim tExcedenteDiario As Double
        Dim tSueldoReglamento As Double
        Dim tImpuestoExcedente As Double

        Try
            tConceptos = mCONCEPTOS

            tDiasPeriodo = 30
            tIngresoAnual = mTRABAJADOR.SueldoDiario * tDiasPeriodo
            ' This baseline tax on 30 days of salary is subtracted from each excess calculation
            ' below.
            tViejoImpuesto.CalculoReglamento113_(tIngresoAnual)

            If tConceptos("30").Reglamento = 86 Then
                ' A captured 51B Cap1 takes priority. Next comes a captured 51D, but only when its
                ' Cap3 is 1. If 51D is captured with any other Cap3, tImpuestoReal stays 0.
                If tConceptos("51B").Capturado Then
                    tImpuestoReal = tConceptos("51B").Cap1
                ElseIf tConceptos("51D").Capturado Then
                    If tConceptos("51D").Cap3 = 1 Then
                        tImpuestoReal = tConceptos("51D").Cap1
                    End If
                Else
                    tExcedenteAnual = tConceptos("30").Total - tConceptos("EX30").Total
                    ' Spreads the yearly excess over 30 days. For example, an excess of 3650 gives
                    ' 3650/365*30 = 300.
                    tExcedenteDiario = tExcedenteAnual / 365 * tDiasPeriodo

                    tSueldoReglamento = tIngresoAnual + tExcedenteDiario
                    tImpuesto113.CalculoReglamento113_(tSueldoReglamento)

                    tImpuestoExcedente = tImpuesto113.ISPT - tViejoImpuesto.ISPT
                    If tExcedenteDiario <> 0 Then
                        ' The extra tax per unit of the excess share becomes the rate for the
                        ' whole excess. For example, an extra tax of 30 on 300 gives a rate of
                        ' 0.1, and 3650*0.1 = 365. A zero excess gives zero and avoids the
                        ' division.
                        tPorcentajeImpuesto = tImpuestoExcedente / tExcedenteDiario
                        tImpuestoReal = tExcedenteAnual * tPorcentajeImpuesto
                    Else
                        tImpuestoReal = 0
                    End If
                End If
            Else
                tImpuestoReal = 0
            End If

            ' Concept "21" follows the same steps with its own exempt concept EX21. The captured
            ' overrides above apply only to the "30" part.
            If tConceptos("21").Reglamento = 86 Then
                tExcedenteAnual = tConceptos("21").Total - tConceptos("EX21").Total
                tExcedenteDiario = tExcedenteAnual / 365 * tDiasPeriodo

                tSueldoReglamento = tIngresoAnual + tExcedenteDiario

                tImpuesto116.CalculoReglamento113_(tSueldoReglamento)

                tImpuestoExcedente = tImpuesto116.ISPT - tViejoImpuesto.ISPT
                If tExcedenteDiario <> 0 Then
                    tPorcentajeImpuesto = tImpuestoExcedente / tExcedenteDiario
                    tImpuestoReal21 = tExcedenteAnual * tPorcentajeImpuesto
                Else
                    tImpuestoReal21 = 0
                End If
            Else
                tImpuestoReal21 = 0
            End If

            ' 51B is overwritten with the sum of both parts, whatever value it held before.
            tConceptos("51B").Total = tImpuestoReal + tImpuestoReal21

            ' In special periods that are not IsEspecial2 only 51B remains, because the regular
            ' withholding concepts are zeroed.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                tConceptos("51A").Total = 0
                tConceptos("51").Total = 0
                tConceptos("IMP1").Total = 0
                tConceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ALMEVEL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 51C either from captured values or by charging PGR3 at the worker's average
    ''' monthly tax rate. That rate is the table tax on the daily salary times the days in the month
    ''' of the period's start date.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim tIngresoMensual As Double
        Dim tPorcentajeImpuesto As Double
        Dim tDias As Integer
        Dim tPercepcion26 As Double
        Dim tImpuesto51 As Double
        Dim tConcepto As CLS_CONCEPTO
        Dim tImpuesto113 As New CLS_IMPUESTOS

        Try
            tConcepto = mCONCEPTOS("51C")
            ' A captured 51C uses the first non-zero Cap field, and 0 when all three are zero.
            If tConcepto.Capturado Then
                If tConcepto.Cap1 <> 0 Then
                    tConcepto.Total = tConcepto.Cap1
                ElseIf tConcepto.Cap2 <> 0 Then
                    tConcepto.Total = tConcepto.Cap2
                ElseIf tConcepto.Cap3 <> 0 Then
                    tConcepto.Total = tConcepto.Cap3
                Else
                    tConcepto.Total = 0
                End If
            Else
                tDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                tIngresoMensual = mTRABAJADOR.SueldoDiario * tDias
                tImpuesto113.CalculoReglamento113_(tIngresoMensual)
                ' Worked example: monthly income 31000 with a tax of 3100 gives a rate of 0.1, so
                ' a PGR3 of 5000 yields 500.
                tPorcentajeImpuesto = tImpuesto113.ISPT / tIngresoMensual
                tPercepcion26 = mCONCEPTOS("PGR3").Total
                tImpuesto51 = tPercepcion26 * tPorcentajeImpuesto
                tConcepto.Total = tImpuesto51
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 51D is captured, a Cap3 of 0 uses Cap1 as the total, and any other Cap3 sets the total
    ''' to 0.01. When it is not captured, the total is left unchanged. The routine that computes 51B
    ''' reads Cap1 of 51D as the adjustment when Cap3 is 1.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim tConcepto As CLS_CONCEPTO
        Try
            tConcepto = mCONCEPTOS("51D")
            If tConcepto.Capturado Then
                If tConcepto.Cap3 = 0 Then
                    tConcepto.Total = tConcepto.Cap1
                Else
                    tConcepto.Total = 0.01
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces the 51B total with the first non-zero of Cap1, Cap2 and Cap3, and leaves it
    ''' unchanged when all three are zero.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            tConceptos = mCONCEPTOS

            If tConceptos("51B").Cap1 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap1
            ElseIf tConceptos("51B").Cap2 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap2
            ElseIf tConceptos("51B").Cap3 <> 0 Then
                tConceptos("51B").Total = tConceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1 (or 0). Otherwise it draws down each "51C" balance in mSALDOS,
    ''' adding at most Descuento per balance to the existing total.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim lSaldo As Double
        Dim mSaldo As CLS_SALDOS
        Dim tConcepto As CLS_CONCEPTO

        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' With Saldo 500 and Descuento 200 the total grows by 200 and 300
                            ' remains. With Saldo 150 and Descuento 200 only 150 is taken and the
                            ' remaining balance is 0.
                            lSaldo = mSaldo.Saldo - mSaldo.Descuento
                            tConcepto = mCONCEPTOS("51C")
                            tConcepto.Total += IIf(lSaldo > 0, mSaldo.Descuento, mSaldo.Saldo)
                            ' With more than one matching balance, the totals add up but Saldo
                            ' keeps only the last balance's remainder.
                            mCONCEPTOS("51C").Saldo = IIf(lSaldo > 0, lSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces the 51E total with the first non-zero of Cap1, Cap2 and Cap3, and leaves it
    ''' unchanged when all three are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            tConceptos = mCONCEPTOS

            If tConceptos("51E").Cap1 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap1
            ElseIf tConceptos("51E").Cap2 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap2
            ElseIf tConceptos("51E").Cap3 <> 0 Then
                tConceptos("51E").Total = tConceptos("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

End Class
