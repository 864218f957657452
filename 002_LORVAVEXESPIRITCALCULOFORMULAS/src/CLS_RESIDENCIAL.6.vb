' Computes income-tax withholding concepts for one worker and one period by reading and writing
' Total values in a concept collection keyed by codes such as PGR1, IMP1, CRED, 51 and 51A. Each
' routine finds a monthly or projected base, looks up bracket rows from CLS_TABLAS_IMPUESTOS or
' runs CLS_IMPUESTOS.CalculoReglamento113_ on it, and scales the tax back to the days actually
' paid. Captured values (Cap1, then Cap2, then Cap3) replace computed totals, which is why those
' checks come after the calculation they override. The routines depend on totals such as DNOM,
' DPEND, PGR1 and PGR3 already being filled, and each catches its own exceptions and reports them
' in a message box rather than rethrowing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO
Imports CONSOFT.CONCEPTO

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's taxable income from what has been paid so far plus the daily wage for
    ''' the periods still to come, taxes that projection, and leaves the net in 51 (positive) or 51A
    ''' (negative). The function sets no return value; its results are the Total fields it writes
    ''' into the concept collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodos As CLS_PERIODO = mPERIODO
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dblDiasPeriodo As Double = Periodos.SecuenciasMes - Periodos.SecuenciaActual + 1
            If dblDiasPeriodo <= 0 Then
                dblDiasPeriodo = 1
            End If
            ' Any category other than SEMANAL is treated as 15 days per period.
            Dim iDiasXsecuencia As Integer = IIf(Periodos.Categoria = "SEMANAL", 7, 15)
            Dim dblDiasTrabajados As Double
            Dim dblDiasPendientes As Double
            ' Pending days exclude the current period, so the example above (3 periods of 7 days)
            ' gives 21 - 7 = 14; at month end nothing is pending.
            dblDiasPendientes = IIf(Periodos.IsMesFin, 0, dblDiasPeriodo * iDiasXsecuencia)
            If dblDiasPendientes > 0 Then
                dblDiasPendientes = dblDiasPendientes - iDiasXsecuencia
            End If
            ' Worked days keep the current period, giving 21 in the same example; this is zero at
            ' month end, but it is only used as a divisor in the branches where IsMesFin is false.
            dblDiasTrabajados = IIf(Periodos.IsMesFin, 0, dblDiasPeriodo * iDiasXsecuencia)

            ' Days in the month for the final prorating of 51A, e.g. 4 weekly periods give 28.
            Dim iDiasXmes As Integer = Periodos.SecuenciasMes * iDiasXsecuencia

            Dim dblBaseGRAV As Double
            Dim dblImpt As Double
            ' Sum of the DVIG, SEPD and DVAC totals for this period; it acts as the day count that
            ' prorates IMP1 and CRED below.
            Dim dblNoGRAV = Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DVAC").Total

            Dim dblCredito As Double
            Dim iTrabajado As Integer

            ' Adds the month's accumulated DVIG, SEPD and DVAC to this period's amount; being an
            ' Integer under Option Strict Off, the Double sum is rounded on assignment. A zero
            ' here plus a zero dblNoGRAV makes IMP1 and CRED zero.
            iTrabajado = dblNoGRAV + Manuales("DVIG").AcumuladoMensual + Manuales("SEPD").AcumuladoMensual +
                           Manuales("DVAC").AcumuladoMensual

            ' A captured PGR1 replaces both its total and the base, so no projection is added.
            If Conceptos("PGR1").Capturado Then

                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                dblBaseGRAV = Conceptos("PGR1").Total
            Else

                ' Projected base is this period's PGR1, the month's accumulated PGR1 and the daily
                ' wage for the pending days, e.g. 2000 + 4000 + 300 * 14 = 10200.
                dblBaseGRAV = Conceptos("PGR1").Total + Manuales("PGR1").AcumuladoMensual +
                              Trabajador.SueldoDiario * dblDiasPendientes
            End If

            ' Tests the PGR1 total, not the projected base; with no gravable income this period
            ' both IMP1 and CRED are zeroed in the Else branch.
            If Conceptos("PGR1").Total > 0 Then

                ' All three bracket rows are picked by the same projected base; the subsidy row is
                ' fetched but this routine reads only the tax and credit rows.
                Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblBaseGRAV)
                Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblBaseGRAV)
                Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblBaseGRAV)

                Dim dblLimiteInferior As Double
                Dim dblCuotaFija As Double
                Dim dblExcedente As Double

                If Conceptos("IMP1").Capturado Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                Else
                    dblLimiteInferior = TablaISPT.LimiteInferior
                    dblCuotaFija = TablaISPT.CuotaFija
                    dblExcedente = TablaISPT.Excedente / 100

                    ' Bracket formula: the amount above the lower limit times the rate plus the
                    ' fixed fee, e.g. base 10000, limit 9000, rate 20 (0.20), fee 500 gives 1000 *
                    ' 0.20 + 500 = 700.
                    dblImpt = (dblBaseGRAV - dblLimiteInferior) * dblExcedente + dblCuotaFija

                    ' At month end the tax already withheld this month is subtracted whole; in
                    ' other weekly periods that difference is spread over the worked days and
                    ' multiplied by dblNoGRAV.
                    If Periodos.Categoria = "SEMANAL" Then
                        If Periodos.IsMesFin Then
                            If iTrabajado + dblNoGRAV = 0 Then
                                Conceptos("IMP1").Total = 0
                            Else
                                Conceptos("IMP1").Total = (dblImpt - Manuales("IMP1").AcumuladoMensual)
                            End If
                        Else

                            If iTrabajado + dblNoGRAV = 0 Then
                                Conceptos("IMP1").Total = 0
                            Else
                                ' Example: (700 - 300) / 21 * 7 = 133.33 for a period with 7 days
                                ' in dblNoGRAV.
                                Conceptos("IMP1").Total = ((dblImpt - Manuales("IMP1").AcumuladoMensual) /
                                                           dblDiasTrabajados * dblNoGRAV)
                            End If
                        End If
                    End If
                    If Periodos.Categoria = "QUINCENAL" Then
                        If Periodos.IsMesFin Then
                            If iTrabajado + dblNoGRAV = 0 Then
                                Conceptos("IMP1").Total = 0
                            Else
                                Conceptos("IMP1").Total = (dblImpt - Manuales("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If iTrabajado + dblNoGRAV = 0 Then
                                Conceptos("IMP1").Total = 0
                            Else
                                ' Unlike the weekly branch, the mid-month quincenal share is taken
                                ' from the full projected tax without subtracting the month's
                                ' accumulated IMP1.
                                Conceptos("IMP1").Total = dblImpt / dblDiasTrabajados * dblNoGRAV
                            End If
                        End If
                    End If
                End If

                ' The credit follows the same capture, month-end and prorating rules as IMP1,
                ' using the fixed fee of the credit row as the monthly credit.
                If Conceptos("CRED").Capturado Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap1
                Else
                    dblCredito = TablaCredito.CuotaFija
                    If dblCredito > 0 Then
                        If Periodos.Categoria = "SEMANAL" Then
                            If Periodos.IsMesFin Then
                                If iTrabajado + dblNoGRAV = 0 Then
                                    Conceptos("CRED").Total = 0
                                Else
                                    Conceptos("CRED").Total = (dblCredito - Manuales("CRED").AcumuladoMensual)
                                End If
                            Else

                                If iTrabajado + dblNoGRAV = 0 Then
                                    Conceptos("CRED").Total = 0
                                Else
                                    Conceptos("CRED").Total = ((dblCredito - Manuales("CRED").AcumuladoMensual) /
                                                               dblDiasTrabajados * dblNoGRAV)
                                End If
                            End If
                        End If
                        If Periodos.Categoria = "QUINCENAL" Then
                            If Periodos.IsMesFin Then
                                If iTrabajado + dblNoGRAV = 0 Then
                                    Conceptos("CRED").Total = 0
                                Else
                                    Conceptos("CRED").Total = (dblCredito - Manuales("CRED").AcumuladoMensual)
                                End If
                            Else
                                If iTrabajado + dblNoGRAV = 0 Then
                                    Conceptos("CRED").Total = 0
                                Else
                                    Conceptos("CRED").Total = dblCredito / dblDiasTrabajados * dblNoGRAV
                                End If
                            End If
                        End If
                    Else
                        ' With no credit in the bracket, any credit accumulated earlier in the
                        ' month is reversed by posting it as a negative total.
                        Conceptos("CRED").Total = 0
                        If Manuales("CRED").AcumuladoMensual > 0 Then
                            Conceptos("CRED").Total = Manuales("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                Conceptos("IMP1").Total = 0
                Conceptos("CRED").Total = 0
            End If
            Dim dblISPT As Double
            ' Net tax is IMP1 minus CRED; a result of exactly zero leaves 51 and 51A with whatever
            ' totals they already had.
            dblISPT = Conceptos("IMP1").Total - Conceptos("CRED").Total

            If dblISPT > 0 Then
                Conceptos("51").Total = dblISPT
                Conceptos("51A").Total = 0
            ElseIf dblISPT < 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = dblISPT
            End If

            ' Before month end a negative net is not carried: both result concepts are zeroed and
            ' CRED is set equal to IMP1 so the two cancel.
            If Not Periodos.IsMesFin And Conceptos("51A").Total <> 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = 0
                Conceptos("CRED").Total = Conceptos("IMP1").Total
            End If

            ' At month end a negative 51A is scaled to the days counted in the accumulated DVIG
            ' and SEPD plus this period's dblNoGRAV, e.g. -100 / 30 * 15 = -50.
            If Periodos.IsMesFin And Conceptos("51A").Total < 0 Then
                Conceptos("51A").Total = Conceptos("51A").Total / iDiasXmes * (Manuales("DVIG").AcumuladoMensual +
                                                                              Manuales("SEPD").AcumuladoMensual +
                                                                              dblNoGRAV)
            End If

            ' A captured 51 takes the first nonzero of Cap1, Cap2, Cap3 and clears 51A; when all
            ' three are zero the computed 51 stays.
            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
                Conceptos("51A").Total = 0
            End If
            ' Checked after 51, so when both are captured 51A wins and 51 ends up zero.
            If Conceptos("51A").Capturado Then
                If Conceptos("51A").Cap1 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap1
                ElseIf Conceptos("51A").Cap2 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap2
                ElseIf Conceptos("51A").Cap3 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap3
                End If
                Conceptos("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Annualised variant that turns the period's PGR1 into a projected monthly base, applies the
    ''' tax, subsidy and credit tables, and stores the period shares in IMP1, SUBS, SUBN, CRED and
    ''' the net in 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodos As CLS_PERIODO = mPERIODO

            Dim dblDiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The projection uses a fixed 30.4166 days, replacing the value just read from
            ' gPARAMS02.
            dblDiasProyecta = 30.4166
            ' Days paid in the period: DNOM plus DPEND totals, used both to project up and to
            ' scale back down.
            Dim dblDiasXmes = Conceptos("DNOM").Total + Conceptos("DPEND").Total

            Dim dblISPT As Double
            Dim dblImpt As Double


            ' Example: PGR1 3000 over 15 days is 200 per day, times 30.4166 gives a base of
            ' 6083.32.
            Dim dblBase As Double = Conceptos("PGR1").Total / dblDiasXmes * dblDiasProyecta
            ' Cap1, then Cap2, then Cap3 can replace PGR1 even when it is not flagged as captured;
            ' the base is recomputed from the replaced total.
            If Conceptos("PGR1").Cap1 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                dblBase = Conceptos("PGR1").Total / dblDiasXmes * dblDiasProyecta
            ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                dblBase = Conceptos("PGR1").Total / dblDiasXmes * dblDiasProyecta
            ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                dblBase = Conceptos("PGR1").Total / dblDiasXmes * dblDiasProyecta
            End If
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblBase)
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblBase)
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblBase)
            Dim dblLimiteInferior As Double = TablaISPT.LimiteInferior
            Dim dblCuotaFija As Double = TablaISPT.CuotaFija
            Dim dblExcedente As Double = TablaISPT.Excedente / 100
            ' Tax for the projected month, using the same bracket formula as the projection
            ' routine above.
            dblImpt = (dblBase - dblLimiteInferior) * dblExcedente +
                      dblCuotaFija

            ' Scales the monthly tax back to the paid days, e.g. 700 / 30.4166 * 15 = 345.20.
            Conceptos("IMP1").Total = dblImpt / dblDiasProyecta * dblDiasXmes
            ' Here the IMP1 override applies only when IMP1 is flagged as captured.
            If Conceptos("IMP1").Capturado Then
                If Conceptos("IMP1").Cap1 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                ElseIf Conceptos("IMP1").Cap2 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
                ElseIf Conceptos("IMP1").Cap3 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
                End If
            End If

            Dim dblSubsidio As Double
            Dim dblLimiteSuperior As Double
            Dim dblSubsidioPagado As Double
            Dim dblSubsidioNoPagado As Double
            Dim Porcentaje As Double
            Dim dblCredito As Double


            ' Switches the limit and fee to the subsidy row; dblExcedente still holds the rate
            ' from the tax row.
            dblLimiteInferior = TablaSubsidio.LimiteInferior
            dblCuotaFija = TablaSubsidio.CuotaFija
            Porcentaje = TablaSubsidio.Excedente / 100

            ' The subsidy multiplies the excess by the tax-row rate and the subsidy-row
            ' percentage, adds the subsidy fee, then applies gPARAMS02.FactorSubcidio.
            dblSubsidio = ((dblBase - dblLimiteInferior) * dblExcedente * Porcentaje + dblCuotaFija) *
                          gPARAMS02.FactorSubcidio

            Conceptos("SUBS").Total = dblSubsidio / dblDiasProyecta * dblDiasXmes
            ' SUBN holds the part of the subsidy removed by FactorSubcidio, prorated to the paid
            ' days like SUBS.
            Conceptos("SUBN").Total =
                ((dblBase - dblLimiteInferior) * dblExcedente * Porcentaje + dblCuotaFija - dblSubsidio) /
                dblDiasProyecta * dblDiasXmes

            ' The credit is the fixed fee of the credit row, prorated to the paid days; the Cap
            ' overrides follow without a Capturado check.
            dblCredito = TablaCredito.CuotaFija

            Conceptos("CRED").Total = dblCredito / dblDiasProyecta * dblDiasXmes
            If Conceptos("CRED").Cap1 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            ElseIf Conceptos("CRED").Cap2 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap2
            ElseIf Conceptos("CRED").Cap3 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap3
            End If

            ' Net tax is IMP1 minus subsidy plus credit; unlike the projection routine, a zero
            ' result sets 51 to zero and 51A to zero too.
            dblISPT = Conceptos("IMP1").Total - (Conceptos("SUBS").Total + Conceptos("CRED").Total)

            If dblISPT > 0 Then
                Conceptos("51").Total = dblISPT
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = dblISPT
            End If


            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
            End If

            ' The 51A override is not gated by Capturado and does not clear 51, so both can hold
            ' values.
            If Conceptos("51A").Cap1 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
            ElseIf Conceptos("51A").Cap2 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap2
            ElseIf Conceptos("51A").Cap3 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51B tax on amounts taxed under regulation 86 (concepts 30 and 21) as the extra
    ''' tax their monthly share adds on top of a 30-day salary.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim IMPT_A_UNO As New CLS_IMPUESTOS
        Dim IMPT_GRAV30_A_DOS As New CLS_IMPUESTOS
        Dim IMPT_GRAV21_A_DOS As New CLS_IMPUESTOS

        Try

            Dim dblBase As Double
            Dim i_51B As Double
            Dim i_51B21 As Double
            Dim dblBaseGravable30 As Double
            Dim dblPagoMensual30 As Double
            Dim dblBaseGrav30 As Double
            Dim dblDiasXsemana As Integer
            Dim dblBaseGravable21 As Double
            Dim dblPagoMensual21 As Double
            Dim dblBaseGrav21 As Double
            Dim dblImpt As Double
            Dim dblFactor As Double

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The base always uses 30 days despite the variable name.
            dblDiasXsemana = 30

            dblBase = mTRABAJADOR.SueldoDiario * dblDiasXsemana

            ' Tax on the salary alone; its ISPT is subtracted from each combined calculation below
            ' to isolate the marginal tax.
            IMPT_A_UNO.CalculoReglamento113_(dblBase)

            ' For concept 30 a captured 51B is used as is; otherwise, when 51D is captured with
            ' Cap3 equal to 1, its Cap1 becomes the 51B amount, and any other Cap3 leaves the
            ' concept-30 part at zero.
            If Conceptos("30").Reglamento = 86 Then
                If Conceptos("51B").Capturado Then
                    i_51B = Conceptos("51B").Cap1
                ElseIf Conceptos("51D").Capturado Then
                    If Conceptos("51D").Cap3 = 1 Then
                        i_51B = Conceptos("51D").Cap1
                    End If
                Else
                    ' The taxable part is the total minus its exempt part, converted to a 30-day
                    ' share, e.g. 3650 / 365 * 30 = 300.
                    dblBaseGravable30 = Conceptos("30").Total - Conceptos("EX30").Total
                    dblPagoMensual30 = dblBaseGravable30 / 365 * dblDiasXsemana
                    dblBaseGrav30 = dblBase + dblPagoMensual30

                    IMPT_GRAV30_A_DOS.CalculoReglamento113_(dblBaseGrav30)

                    ' Marginal tax of that share; dividing by the share gives an effective rate,
                    ' e.g. 60 / 300 = 0.2, which is then applied to the whole taxable amount: 3650
                    ' * 0.2 = 730.
                    dblImpt = IMPT_GRAV30_A_DOS.ISPT - IMPT_A_UNO.ISPT
                    ' A zero share would give a zero divisor, so the amount is set to zero
                    ' instead.
                    If dblPagoMensual30 <> 0D Then
                        dblFactor = dblImpt / dblPagoMensual30
                        i_51B = dblBaseGravable30 * dblFactor
                    Else
                        i_51B = 0D
                    End If
                End If
            Else
                i_51B = 0D
            End If
            ' Concept 21 gets the same marginal-rate calculation but has no capture shortcut.
            If Conceptos("21").Reglamento = 86 Then
                dblBaseGravable21 = Conceptos("21").Total - Conceptos("EX21").Total
                dblPagoMensual21 = dblBaseGravable21 / 365 * dblDiasXsemana
                dblBaseGrav21 = dblBase + dblPagoMensual21

                IMPT_GRAV21_A_DOS.CalculoReglamento113_(dblBaseGrav21)

                dblImpt = IMPT_GRAV21_A_DOS.ISPT - IMPT_A_UNO.ISPT
                If dblPagoMensual21 <> 0D Then
                    dblFactor = dblImpt / dblPagoMensual21
                    i_51B21 = dblBaseGravable21 * dblFactor
                Else
                    i_51B21 = 0D
                End If
            Else
                i_51B21 = 0D
            End If
            ' 51B is overwritten with the sum of both parts every time this routine runs.
            Conceptos("51B").Total = i_51B + i_51B21
            ' In periods that are IsEspecial but not IsEspecial2 only 51B is kept; the regular
            ' tax, credit and net concepts are zeroed.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                Conceptos("51A").Total = 0D
                Conceptos("51").Total = 0D
                Conceptos("IMP1").Total = 0D
                Conceptos("CRED").Total = 0D
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_RESIDENCIAL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a capture or, otherwise, applies the effective tax rate of a month's salary to
    ''' the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim dblFactor As Double = 0D
        Dim IMPT As New CLS_IMPUESTOS

        Try

            Dim dblDiasXmes As Integer
            Dim dblBase As Double

            Dim con As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' Captured 51C takes the first nonzero of Cap1, Cap2, Cap3, and zero when all three
            ' are zero.
            If con.Capturado Then
                If con.Cap1 <> 0 Then
                    con.Total = con.Cap1
                ElseIf con.Cap2 <> 0 Then
                    con.Total = con.Cap2
                ElseIf con.Cap3 <> 0 Then
                    con.Total = con.Cap3
                Else
                    con.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so a period starting in
                ' February uses 28 or 29 days.
                dblDiasXmes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                dblBase = mTRABAJADOR.SueldoDiario * dblDiasXmes
                IMPT.CalculoReglamento113_(dblBase)

                ' Effective rate of the salary month, e.g. ISPT 310 on a base of 31 * 100 = 3100
                ' gives 0.1; a PGR3 of 2000 then yields 200.
                dblFactor = IMPT.ISPT / dblBase

                Dim dblPgr3 = mCONCEPTOS("PGR3").Total
                Dim dblImportePorCalcular As Double = dblPgr3 * dblFactor
                con.Total = dblImportePorCalcular
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured 51D, Cap3 of zero posts Cap1 as the total; any other Cap3 posts 0.01, and the
    ''' regulation-86 routine uses Cap1 as 51B when Cap3 is 1. Uncaptured 51D is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim con As CLS_CONCEPTO = mCONCEPTOS("51D")
            If con.Capturado Then
                If con.Cap3 = 0 Then
                    con.Total = con.Cap1
                Else
                    con.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only applies overrides: the first nonzero of Cap1, Cap2, Cap3 replaces the 51B total, and
    ''' with all three zero the total computed elsewhere stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("51B").Cap1 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap1
            ElseIf Conceptos("51B").Cap2 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap2
            ElseIf Conceptos("51B").Cap3 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured 51C posts Cap1 or zero; otherwise each 51C balance entry adds its instalment to the
    ''' 51C total, never more than what remains.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Without a balance collection an uncaptured 51C keeps its existing total.
                If mSALDOS IsNot Nothing Then

                    Dim dblSaldoConcepto As Double
                    For Each li_saldo As CLS_SALDOS In mSALDOS
                        If li_saldo.ClaveConcepto = "51C" Then
                            ' Remaining balance after this instalment, e.g. Saldo 500 and
                            ' Descuento 200 leave 300, so 200 is added; Saldo 150 and Descuento
                            ' 200 leave -50, so only the 150 is added.
                            dblSaldoConcepto = li_saldo.Saldo - li_saldo.Descuento
                            With mCONCEPTOS("51C")
                                .Total += IIf(dblSaldoConcepto > 0, li_saldo.Descuento, li_saldo.Saldo)
                            End With
                            ' The concept's Saldo is replaced on each matching entry, so with
                            ' several 51C balances it ends with the last one while Total
                            ' accumulates all of them.
                            mCONCEPTOS("51C").Saldo = IIf(dblSaldoConcepto > 0, dblSaldoConcepto, 0)
                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only applies overrides: the first nonzero of Cap1, Cap2, Cap3 becomes the 51E total, and
    ''' with all three zero the existing total is kept.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("51E").Cap1 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap1
            ElseIf Conceptos("51E").Cap2 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap2
            ElseIf Conceptos("51E").Cap3 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

End Class
