' Calculates the income-tax payroll concepts for one worker and one period, writing each result
' into the Total of a concept in a shared collection keyed by code. The projection methods build a
' monthly taxable base from PGR1, pick bracket rows from tables 113, 114 and 115 of
' CLS_TABLAS_IMPUESTOS, compute IMP1 and CRED, and net them into 51 when positive or 51A when
' negative. The reglamento methods derive 51B and 51C from the rate on a 30-day or calendar-month
' salary. The adjustment methods mostly copy captured values. Capture works the same way
' throughout: the Capturado flag or the Cap1, Cap2 and Cap3 fields replace a computed Total,
' usually with the first nonzero field. Totals such as PGR1, PGR3 and the day concepts must
' already be filled in before these methods run, and errors are shown in a message box rather than
' thrown.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO


#Region "IMPUESTO SOBRE LA RENTA"

    ''' <summary>
    ''' Projects the month's tax by sequences and spreads what remains evenly over the sequences
    ''' still to run. The function assigns no return value, so callers get Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SecuenciasAProyectar As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' Counts the current sequence and those still left in the month. For example,
            ' SecuenciasMes 4 with SecuenciaActual 2 gives 3. The floor of 1 keeps the divisions
            ' further down from reaching zero when the current sequence is past the month's count.
            If SecuenciasAProyectar <= 0 Then SecuenciasAProyectar = 1
            Dim TotalProyectado As Double
            ' A captured PGR1 becomes the whole monthly base as entered, with no projection.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                TotalProyectado = CONCEPTOS("PGR1").Total
            Else
                ' The period's taxable pay is repeated for each remaining sequence and the month's
                ' accumulated amount is added, e.g. 1000 * 3 + 2000 = 5000. MANUALES here is not
                ' the mANUALES argument, because its local copy is commented out, so the name
                ' resolves outside this method.
                TotalProyectado = CONCEPTOS("PGR1").Total * SecuenciasAProyectar + MANUALES("PGR1").AcumuladoMensual
            End If
            Dim t1 As Double, t2 As Double, t3 As Double
            ' Tests this period's PGR1 rather than TotalProyectado, so a period with no taxable
            ' pay owes no tax even if earlier periods accumulated some.
            If CONCEPTOS("PGR1").Total > 0 Then
                Dim TABLA_113 As CLS_TABLAS_IMPUESTOS, TABLA_114 As CLS_TABLAS_IMPUESTOS, TABLA_115 As CLS_TABLAS_IMPUESTOS
                TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalProyectado)
                TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalProyectado)
                TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalProyectado)
                Dim im1_lim As Double, im1_cuota As Double, im1_exce As Double
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    im1_lim = TABLA_113.LimiteInferior
                    im1_cuota = TABLA_113.CuotaFija
                    ' Marginal tax: Excedente is a percentage of the amount above LimiteInferior,
                    ' and CuotaFija is added to it. A base of 5000, a limit of 4000, 10% and a
                    ' quota of 200 give 300.
                    im1_exce = (TotalProyectado - im1_lim) * (TABLA_113.Excedente / 100)
                    t1 = im1_exce + im1_cuota
                    ' Subtracting the IMP1 already accumulated this month leaves what is still
                    ' owed for the remaining sequences.
                    CONCEPTOS("IMP1").Total = (t1) - MANUALES("IMP1").AcumuladoMensual
                End If

                Dim im_cred_cuota As Double
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed quota of the table 115 row, less the credit already
                    ' accumulated.
                    im_cred_cuota = TABLA_115.CuotaFija
                    CONCEPTOS("CRED").Total = im_cred_cuota - MANUALES("CRED").AcumuladoMensual
                End If

                ' Spreads the remaining amount evenly, so 300 over 3 sequences gives 100 now.
                ' Captured IMP1 and CRED values are divided here as well.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / SecuenciasAProyectar
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / SecuenciasAProyectar
            Else
                ' With no taxable pay, the tax, the credit and SUBS are cleared, so the netting
                ' below sees zero.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            Dim im As Double
            ' A positive net goes to 51, and a negative net goes to 51A with its sign kept. When
            ' the net is exactly zero, neither concept is written and both keep their earlier
            ' Totals.
            im = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If im > 0 Then
                CONCEPTOS("51").Total = im
                CONCEPTOS("51A").Total = 0
            ElseIf im < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = im
            End If

            ' Takes the first nonzero of Cap1, Cap2 and Cap3, and clears 51A even if all three are
            ' zero. The 51A check runs afterwards, so a captured 51A wins when both concepts are
            ' captured.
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
        Catch e As Exception

            ' The error is reported and swallowed, so the concepts keep whatever Totals were
            ' written before the exception.
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's tax by days: future days are paid at the daily salary, and tax and
    ''' credit are prorated by the days worked this period. Returns Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SecuenciasAProyectar As Double = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If SecuenciasAProyectar <= 0 Then SecuenciasAProyectar = 1

            ' Any category other than SEMANAL counts as 15 days per period. IIf evaluates both of
            ' its arguments.
            Dim tdmXperiodo As Integer = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' Counts the days of future periods only. Weekly with 3 sequences left gives 21 - 7 =
            ' 14, and the result is 0 at month end.
            Dim DiasAcumulados As Double = IIf(PERIODO.IsMesFin, 0, SecuenciasAProyectar * tdmXperiodo)
            If DiasAcumulados > 0 Then DiasAcumulados -= tdmXperiodo
            ' Keeps the current period's days, 21 in the same example. Outside month end it is at
            ' least tdmXperiodo, so the mid-month divisions by it never divide by zero.
            Dim DiasPeriodo As Double = IIf(PERIODO.IsMesFin, 0, SecuenciasAProyectar * tdmXperiodo)
            ' Days in the month, e.g. 4 weekly sequences give 28. Used only in the month-end
            ' proration of 51A.
            Dim DiasxMes As Integer = PERIODO.SecuenciasMes * tdmXperiodo

            ' Days this period from DVIG, SEPD and DVAC. TDMes adds the month's accumulated days
            ' and is stored as Integer, so a fractional sum is rounded.
            Dim TDDay As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            Dim TDMes As Integer = TDDay + MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual


            Dim TotalProyectado As Double
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                TotalProyectado = CONCEPTOS("PGR1").Total
            Else
                ' Monthly base = this period + the month's accumulated amount + daily salary *
                ' future days, e.g. 1400 + 2800 + 200 * 14 = 7000.
                TotalProyectado = CONCEPTOS("PGR1").Total + MANUALES("PGR1").AcumuladoMensual + TRABAJADOR.SueldoDiario * DiasAcumulados
            End If
            Dim t1 As Double, t2 As Double, t3 As Double
            If CONCEPTOS("PGR1").Total > 0 Then
                Dim TABLA_113 As CLS_TABLAS_IMPUESTOS, TABLA_114 As CLS_TABLAS_IMPUESTOS, TABLA_115 As CLS_TABLAS_IMPUESTOS
                TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalProyectado)
                TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalProyectado)
                TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalProyectado)

                'ISPT : QUINCENAL //////////////////////////////////////////////////////////////////////////////////////////////////////
                Dim im1_lim As Double, im1_cuota As Double, im1_exce As Double
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    im1_lim = TABLA_113.LimiteInferior
                    im1_cuota = TABLA_113.CuotaFija
                    im1_exce = ((TotalProyectado - im1_lim) * (TABLA_113.Excedente / 100))
                    t1 = im1_exce + im1_cuota
                    ' IMP1 is computed only for SEMANAL and QUINCENAL, so an uncaptured IMP1 in
                    ' any other category keeps its earlier Total. When there are no days this
                    ' period or accumulated, the tax is zero.
                    If PERIODO.Categoria = "SEMANAL" Then
                        ' At month end the monthly tax, less the IMP1 already accumulated, is
                        ' charged in full.
                        If PERIODO.IsMesFin Then
                            If TDMes + TDDay = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = (t1) - MANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If TDMes + TDDay = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Weekly, mid-month: the remaining tax is prorated as the days
                                ' worked over the days left. For example, (600 - 200) / 21 * 7 ≈
                                ' 133.33.
                                CONCEPTOS("IMP1").Total = (t1 - MANUALES("IMP1").AcumuladoMensual) / DiasPeriodo * TDDay
                            End If

                        End If
                    End If

                    If PERIODO.Categoria = "QUINCENAL" Then
                        If PERIODO.IsMesFin Then
                            If TDMes + TDDay = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = (t1) - MANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If TDMes + TDDay = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Quincenal, mid-month: the full monthly tax t1 is prorated
                                ' without subtracting the accumulated IMP1, unlike the weekly
                                ' branch.
                                CONCEPTOS("IMP1").Total = (t1) / DiasPeriodo * TDDay
                            End If
                        End If

                    End If

                End If

                'ISPT-MENSUAL :: CREDITO  /////////////////////////////////////////////////////////////////////////////////////////////////
                Dim im_cred_cuota As Double
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    im_cred_cuota = TABLA_115.CuotaFija
                    ' A positive credit quota follows the same category and month-end split as
                    ' IMP1.
                    If im_cred_cuota > 0 Then
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then

                                If TDMes + TDDay = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (im_cred_cuota - MANUALES("CRED").AcumuladoMensual)
                                End If
                            Else
                                If TDMes + TDDay = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (im_cred_cuota - MANUALES("CRED").AcumuladoMensual) / DiasPeriodo * TDDay
                                End If
                            End If
                        End If

                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If TDMes + TDDay = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (im_cred_cuota - MANUALES("CRED").AcumuladoMensual)
                                End If
                            Else
                                If TDMes + TDDay = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    ' As with IMP1, the quincenal mid-month credit does not
                                    ' subtract the accumulated credit.
                                    CONCEPTOS("CRED").Total = (im_cred_cuota) / DiasPeriodo * TDDay
                                End If
                            End If
                        End If
                    Else
                        ' When this bracket gives no credit, any credit accumulated this month is
                        ' reversed as a negative, so an accumulated 50 gives CRED -50.
                        CONCEPTOS("CRED").Total = 0
                        If MANUALES("CRED").AcumuladoMensual > 0 Then
                            CONCEPTOS("CRED").Total = MANUALES("CRED").AcumuladoMensual * (-1)
                        End If
                    End If


                End If
            Else
                'si no tiene pago gravado, no causa impuestos 
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            'si el 51->ISR, es menor que el subsidio p{agado a cuenta para el empleado, entonces hay que regresar la diferencia, 
            'convirtiendolo en un 51A
            Dim im As Double
            im = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            ' As in d_51_ISPT_Proyecta, a zero net leaves 51 and 51A untouched.
            If im > 0 Then
                CONCEPTOS("51").Total = im
                CONCEPTOS("51A").Total = 0
            ElseIf im < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = im
            End If

            ' Mid-month, a nonzero 51A is not paid out. Both results are cleared and CRED is
            ' lowered to IMP1, so the credit only cancels the tax. The test also catches a 51A
            ' left over from an earlier run when the net was zero.
            If Not PERIODO.IsMesFin And CONCEPTOS("51A").Total <> 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
            End If
            If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                ' At month end a negative 51A is prorated by days. The divisor is the month's days
                ' and the multiplier is the accumulated DVIG, SEPD and DVAC days plus this period's
                ' days. Example: -100 / 28 * 21 = -75.
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Total / DiasxMes * (MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual + TDDay)
            End If

            ' Capture override as in d_51_ISPT_Proyecta. It runs after the month-end proration, so
            ' captured values are used as entered.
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
        Catch e As Exception

            ' Reported and swallowed, as in d_51_ISPT_Proyecta.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try

    End Function

    ''' <summary>
    ''' Scales the period's taxable pay to a month of 30.4166 days, finds the monthly tax, subsidy
    ''' and credit, and prorates each back to the period's days before netting them. Returns
    ''' Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            Dim base30 As Double = gPARAMS02.DiasProyecta
            ' This constant replaces the value read from DiasProyecta, so the projection uses
            ' 30.4166 days whatever the parameter holds.
            base30 = 30.4166

            Dim DiasAProyectar As Double
            ' The period's days are DNOM plus DPEND.
            DiasAProyectar = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            Dim BaseProyectada As Double
            ' For example, 1500 over 15 days is 100 a day, times 30.4166 = 3041.66. Double
            ' division by zero yields Infinity or NaN rather than an exception, and a zero day
            ' count resets the base to zero just below.
            BaseProyectada = CONCEPTOS("PGR1").Total / DiasAProyectar * base30
            ' The first nonzero capture replaces PGR1 without checking Capturado, and the base is
            ' recomputed.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                BaseProyectada = CONCEPTOS("PGR1").Total / DiasAProyectar * base30
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                BaseProyectada = CONCEPTOS("PGR1").Total / DiasAProyectar * base30
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                BaseProyectada = CONCEPTOS("PGR1").Total / DiasAProyectar * base30
            End If
            If DiasAProyectar = 0 Then BaseProyectada = 0

            Dim TABLA_113 As CLS_TABLAS_IMPUESTOS, TABLA_114 As CLS_TABLAS_IMPUESTOS, TABLA_115 As CLS_TABLAS_IMPUESTOS
            TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseProyectada)
            TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseProyectada)
            TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseProyectada)


            Dim im1_exce As Double, im1_cuota As Double, im_cred_cuota As Double, subs_cuota As Double, im1_lim As Double, subs_lim As Double

            im1_lim = TABLA_113.LimiteInferior
            im1_cuota = TABLA_113.CuotaFija
            im1_exce = (BaseProyectada - im1_lim) * (TABLA_113.Excedente / 100)
            Dim t1 As Double = (im1_exce) + im1_cuota
            ' Brings the monthly tax back to the period, e.g. 300 / 30.4166 * 15 ≈ 147.95. A
            ' captured IMP1 replaces it only when Capturado is set and a capture field is nonzero.
            CONCEPTOS("IMP1").Total = (t1) / 30.4166 * DiasAProyectar
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            subs_lim = TABLA_114.LimiteInferior
            subs_cuota = TABLA_114.CuotaFija
            ' The subsidy is the excess over the table 114 limit, times the Excedente rates of
            ' both table 113 and table 114, plus table 114's fixed quota.
            Dim t2 As Double = ((BaseProyectada - subs_lim) * (TABLA_113.Excedente / 100) * (TABLA_114.Excedente / 100)) + subs_cuota
            ' FactorSubcidio splits t2: SUBS takes t2 * factor and SUBN the rest (t2c = t2 - t2p),
            ' and both are prorated alike. A factor of 0.8 on 100 gives 80 and 20 before
            ' prorating.
            Dim t2p As Double = t2 * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = t2p / 30.4166 * DiasAProyectar

            Dim t2c As Double = ((BaseProyectada - subs_lim) * (TABLA_113.Excedente / 100) * (TABLA_114.Excedente / 100)) + subs_cuota - t2p
            CONCEPTOS("SUBN").Total = t2c / 30.4166 * DiasAProyectar

            im_cred_cuota = TABLA_115.CuotaFija
            ' The credit quota is prorated the same way, and a nonzero capture field then replaces
            ' it without checking Capturado.
            CONCEPTOS("CRED").Total = im_cred_cuota / 30.4166 * DiasAProyectar
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            ' Tax less subsidy and credit. Unlike the projection methods, a zero net falls into
            ' the else branch and sets both 51 and 51A to zero.
            Dim T3 As Double = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            If T3 > 0 Then
                CONCEPTOS("51").Total = T3
                CONCEPTOS("51A").Total = 0
            Else

                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = T3
            End If

            ' A captured 51 here does not clear 51A.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If
            ' Applied without testing Capturado; a nonzero capture field clears 51.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                CONCEPTOS("51").Total = 0
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                CONCEPTOS("51").Total = 0
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                CONCEPTOS("51").Total = 0
            End If
        Catch e As Exception
            ' Reported and swallowed, so the partial totals remain.
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try

    End Function


#End Region

#Region "REGLAMENTO"

    ''' <summary>
    ''' Computes 51B as the extra tax that concepts 30, 21 and 29 add when their amounts are spread
    ''' over a 30-day month. Returns Nothing.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPU_base As New CLS_IMPUESTOS
        Dim mIMPU_normal As New CLS_IMPUESTOS
        Dim mIMPU_anual As New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim sobresueldoNorm As Double = 0
            Dim sobresueldoAnual As Double = 0
            Dim minmogravado As Double = 0

            Dim percepDias As Integer
            Dim ingresoGravado As Double, tasa As Double, impuestoCausado As Double, nuevoIngresoGravado As Double, nuevoImpCausado As Double, incrementoIsr As Double
            Dim percepciones As Double, percepcionesGravables As Double

            'Cálculo reglamento art. 86 lisr
            percepDias = 30
            ' The reference income is 30 daily salaries, and its ISPT from CalculoReglamento113_
            ' is the baseline for each increment below.
            ingresoGravado = mTRABAJADOR.SueldoDiario * percepDias
            mIMPU_base.CalculoReglamento113_(ingresoGravado)

            ' Applies only when concept 30's Reglamento is 86. A captured 51B's Cap1 wins.
            ' Otherwise a captured 51D with Cap3 = 1 supplies its Cap1, and a captured 51D with
            ' any other Cap3 leaves this part at 0.
            If CONCEPTOS("30").Reglamento = 86 Then
                If CONCEPTOS("51B").Capturado Then
                    sobresueldoNorm = CONCEPTOS("51B").Cap1
                ElseIf CONCEPTOS("51D").Capturado Then
                    If CONCEPTOS("51D").Cap3 = 1 Then
                        sobresueldoNorm = CONCEPTOS("51D").Cap1
                    End If
                Else
                    ' The taxable part (the total less EX30) becomes a 30-day share, so 3650 / 365
                    ' * 30 = 300. The extra ISPT divided by that share is a rate applied to the
                    ' whole amount: an extra 30 gives 0.1, so the result is 365.
                    percepciones = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    percepcionesGravables = percepciones / 365 * percepDias
                    nuevoIngresoGravado = ingresoGravado + percepcionesGravables
                    mIMPU_normal.CalculoReglamento113_(nuevoIngresoGravado)
                    incrementoIsr = mIMPU_normal.ISPT - mIMPU_base.ISPT
                    ' A zero share skips the division, so the rate is not computed from zero.
                    If percepcionesGravables <> 0 Then
                        tasa = incrementoIsr / percepcionesGravables
                        sobresueldoNorm = percepciones * tasa
                    Else
                        sobresueldoNorm = 0
                    End If
                End If
            Else
                sobresueldoNorm = 0
            End If

            If CONCEPTOS("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps with its own exempt EX21.
                percepciones = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                percepcionesGravables = percepciones / 365 * percepDias
                nuevoIngresoGravado = ingresoGravado + percepcionesGravables
                mIMPU_anual.CalculoReglamento113_(nuevoIngresoGravado)
                incrementoIsr = mIMPU_anual.ISPT - mIMPU_base.ISPT
                If percepcionesGravables <> 0 Then
                    tasa = incrementoIsr / percepcionesGravables
                    sobresueldoAnual = percepciones * tasa
                Else
                    sobresueldoAnual = 0
                End If
            Else
                sobresueldoAnual = 0
            End If

            If CONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total with nothing exempt, and recalculates mIMPU_anual
                ' for its own base.
                percepciones = CONCEPTOS("29").Total
                percepcionesGravables = percepciones / 365 * percepDias
                nuevoIngresoGravado = ingresoGravado + percepcionesGravables
                mIMPU_anual.CalculoReglamento113_(nuevoIngresoGravado)
                incrementoIsr = mIMPU_anual.ISPT - mIMPU_base.ISPT
                If percepcionesGravables <> 0 Then
                    tasa = incrementoIsr / percepcionesGravables
                    minmogravado = percepciones * tasa
                Else
                    minmogravado = 0
                End If
            Else
                minmogravado = 0
            End If

            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                ' The three parts are summed and floored at zero. A captured 51B takes Cap1
                ' instead.
                CONCEPTOS("51B").Total = sobresueldoNorm + sobresueldoAnual + minmogravado
                If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0
            End If

            ' In periods that are IsEspecial but not IsEspecial2, the regular results 51A, 51,
            ' IMP1 and CRED are cleared, leaving 51B.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
        Catch e As Exception
            MessageBox.Show("CLS_CRYSTAL_MOS.d__REGLAMENTO_86_ : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C as PGR3 times the effective ISPT rate of a calendar month at the daily salary.
    ''' Returns Nothing.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mIMPUESTOS As New CLS_IMPUESTOS()
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            Dim ingresoGravadoAcum As Double, percepDias As Integer, ingresoGravado As Double, impuestoCausado As Double
            Dim tasa As Double = 0, base As Double, impuesto As Double
            ' Captured: the first nonzero capture field is used, and 0 when all three are zero.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' For example, 31 days at 100 gives 3100, an ISPT of 310 gives a rate of 0.1, and
                ' a PGR3 of 5000 gives 500. A zero daily salary makes the rate a Double division
                ' by zero, which yields NaN or Infinity rather than an exception.
                percepDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ingresoGravado = mTRABAJADOR.SueldoDiario * percepDias
                mIMPUESTOS.CalculoReglamento113_(ingresoGravado)
                tasa = mIMPUESTOS.ISPT / ingresoGravado
                base = mCONCEPTOS("PGR3").Total
                impuesto = base * tasa
                mCONCEPTO.Total = impuesto
            End If
        Catch e As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & e.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' When 51D is captured, Cap3 = 0 takes Cap1, and any other Cap3 sets a fixed 0.01 in place of
    ''' the captured amount. In d_51x_REGLAMENTO_86_, a captured 51D with Cap3 = 1 passes its Cap1
    ''' into 51B. An uncaptured 51D is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO51D As CLS_CONCEPTO = mCONCEPTOS("51D")
            If CONCEPTO51D.Capturado Then
                If CONCEPTO51D.Cap3 = 0 Then
                    CONCEPTO51D.Total = CONCEPTO51D.Cap1
                Else
                    CONCEPTO51D.Total = 0.01
                End If
            End If
        Catch e As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51B takes the first nonzero capture field without checking Capturado. If all three are zero,
    ''' the Total stays as it was.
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
        Catch e As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to 51C what each 51C balance allows this period and updates the outstanding balance.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured 51C takes Cap1, or 0 when Cap1 is zero, and the balances are not read.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
                Return Nothing
            End If

            Dim SALDO As Double

            If Not mSALDOS Is Nothing Then
                For Each s As CLS_SALDOS In mSALDOS
                    If s.ClaveConcepto = "51C" Then
                        Dim C As CLS_CONCEPTO
                        ' When the balance covers the discount, the discount is added and the
                        ' remainder kept: a Saldo of 500 and a Descuento of 200 add 200 and leave
                        ' 300. Otherwise the whole balance is added: a Saldo of 150 adds 150 and
                        ' leaves 0. Total accumulates across entries, while Saldo holds only the
                        ' last entry's remainder.
                        SALDO = s.Saldo - s.Descuento
                        C = mCONCEPTOS("51C")
                        C.Total += IIf(SALDO > 0, s.Descuento, s.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(SALDO > 0, SALDO, 0)
                        'GENERACION DEL AJUSTE AL SALDO
                    End If
                Next
            End If

            Return Nothing

        Catch e As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51E takes the first nonzero capture field without checking Capturado, and otherwise keeps
    ''' its Total.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If
        Catch e As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1. Exento and Gravado are zeroed whether or not it is captured.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If

            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0

        Catch e As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for 51C: Cap1 when captured, and Exento and Gravado zeroed in every case.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51C").Capturado Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If

            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0

        Catch e As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for 51D, so a captured Cap3 does not apply here, unlike in d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("51D").Capturado Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If

            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0

        Catch e As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & e.Message)
        End Try
    End Function
End Class
