' Works out tax-related payroll concepts for one worker and period by reading and overwriting
' totals in a concept collection keyed by codes such as PGR1, IMP1, CRED, SUBS, 51 and 51A. The
' calculated amounts use bracket entries with a lower limit, a fixed fee and a percentage rate.
' Captured values (Capturado with Cap1, Cap2, Cap3) usually take precedence over computed ones.
' Call order matters: 51F is derived from 51J's total, and in some periods d_51x_REGLAMENTO_86_
' zeroes the totals that the ISPT methods set. Each method catches its own exceptions and shows
' them in a message box, so any totals written before the failure remain.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the income in PGR1 over the periods left in the month, taxes the projected amount
    ''' and spreads the remaining tax and credit back over those periods. It then splits the net
    ''' result into 51 (positive) or 51A (negative). It has no return value; every result is written
    ''' into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try block so that the Catch handler can still use it to put the
        ' worker's key into the message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim Total As Double
                Dim PreLimiteInferior As Double
                Dim PreCuotaFija As Double
                Dim PreExcedente As Double
                Dim PreImpuesto As Double
                Dim ImpuestoFinal As Double
                Dim CreditoCF As Double
                Dim TI_ISPT13 As CLS_TABLAS_IMPUESTOS
                Dim TI_ISPT14 As CLS_TABLAS_IMPUESTOS
                Dim TI_ISPT15 As CLS_TABLAS_IMPUESTOS
                ' Counts the current period as one of the remaining periods. For example,
                ' SecuenciasMes 4 and SecuenciaActual 3 give 2. A current sequence past the
                ' month's end is clamped to 1, so the divisions below never use zero or a negative
                ' count.
                Dim PeriodosPendientes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If PeriodosPendientes <= 0 Then PeriodosPendientes = 1
                ' A captured PGR1 replaces both the period total and the projected base. Cap1 is
                ' used as is, without multiplying it by the remaining periods or adding the
                ' monthly accumulation.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Total = .Item("PGR1").Total
                Else
                    ' Projection example: a period total of 5000 with 2 periods pending and 10000
                    ' already accumulated this month gives a base of 20000.
                    Total = .Item("PGR1").Total * PeriodosPendientes + mANUALES.Item("PGR1").AcumuladoMensual
                End If
                ' The gate tests the period's PGR1 total, not the projected Total. A zero or
                ' negative period amount therefore zeroes IMP1, CRED and SUBS even when earlier
                ' periods accumulated income.
                If .Item("PGR1").Total > 0 Then
                    TI_ISPT13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Total)
                    TI_ISPT14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Total)
                    TI_ISPT15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Total)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        ' Bracket formula example: with Total 20000, lower limit 15000, rate 20
                        ' and fixed fee 1000, the tax is 5000 × 0.20 + 1000 = 2000.
                        PreLimiteInferior = TI_ISPT13.LimiteInferior
                        PreCuotaFija = TI_ISPT13.CuotaFija
                        PreExcedente = TI_ISPT13.Excedente / 100
                        PreImpuesto = (Total - PreLimiteInferior) * PreExcedente + PreCuotaFija
                        ' Subtracts the tax already recorded this month, so IMP1 holds only the
                        ' tax still owed for the month. With 1200 already recorded, 2000 leaves
                        ' 800.
                        .Item("IMP1").Total = PreImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' The credit is the fixed fee of the entry returned by the 115 lookup for
                        ' the projected base, less the credit already recorded this month.
                        CreditoCF = TI_ISPT15.CuotaFija
                        .Item("CRED").Total = CreditoCF - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' Both branches reach this division, so a captured IMP1 or CRED is also
                    ' divided by the pending periods. Continuing the example, 800 over 2 periods
                    ' gives 400 for this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / PeriodosPendientes
                    .Item("CRED").Total = .Item("CRED").Total / PeriodosPendientes
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                ' If IMP1 and CRED are exactly equal, neither branch below runs, and 51 and 51A
                ' keep whatever totals they already had.
                ImpuestoFinal = .Item("IMP1").Total - .Item("CRED").Total
                If ImpuestoFinal > 0 Then
                    .Item("51").Total = ImpuestoFinal
                    .Item("51A").Total = 0
                ElseIf ImpuestoFinal < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoFinal
                End If
                ' A captured 51 takes the first non-zero of Cap1, Cap2, Cap3. If all three are
                ' zero, the computed total stays. In both cases 51A is cleared.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                ' Runs after the 51 block, so when both are captured, 51A wins and 51 is left at
                ' 0.
                If .Item("51A").Capturado Then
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
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the whole calculation, including the Operacion argument, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. Its own contribution is reporting any exception
    ''' under this method's name.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales the period's PGR1 income to a monthly equivalent, applies the 113, 114 and 115 table
    ''' entries, and scales the resulting tax, subsidy and credit back to the period's days. It then
    ''' nets them into 51 or 51A. Non-zero captures override several concepts along the way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With CONCEPTOS
                Dim TABLA_TMP_XXX As DataTable
                Dim PreLimiteInferior As Double
                Dim PreCuotaFija As Double
                Dim PreExcedente As Double
                Dim PreImpuesto As Double
                Dim PreLimiteInferior_SUBS As Double
                Dim PreCuotaFija_SUBS As Double
                Dim PreExcedente_SUBS As Double
                Dim PreImpuesto_SUBS As Double
                Dim PreLimiteInferior_CRED As Double
                Dim PreCuotaFija_CRED As Double
                Dim PreExcedente_CRED As Double
                Dim PreImpuesto_CRED As Double

                Dim PreCalculo As Double
                Dim IMSS As Double
                Dim SUBS As Double
                Dim SUBSConSueldo As Double
                Dim CRED As Double
                Dim ISPT As Double
                ' The constant replaces the parameter value just read, so every monthly scaling
                ' below uses 30.4166 days.
                Dim DIASPP As Double = gPARAMS02.DiasProyecta
                DIASPP = 30.4166

                Dim d__NOM As Double
                Dim PreTotalAplicar As Double

                Dim TI_ISPT13 As CLS_TABLAS_IMPUESTOS
                Dim TI_ISPT14 As CLS_TABLAS_IMPUESTOS
                Dim TI_ISPT15 As CLS_TABLAS_IMPUESTOS
                Dim ImpuestoFinal As Double

                ' This is Double division, so zero days yields Infinity or NaN instead of raising
                ' an exception; the base is then set to 0 before the table lookup.
                d__NOM = .Item("DNOM").Total + .Item("DPEND").Total

                ' Monthly-equivalent example: a PGR1 total of 3000 over 15 days (DNOM plus DPEND)
                ' gives 3000 / 15 × 30.4166 = 6083.32.
                PreTotalAplicar = .Item("PGR1").Total / d__NOM * DIASPP
                ' A non-zero Cap1, Cap2 or Cap3 overrides PGR1 in that order even when Capturado
                ' is False. The monthly equivalent is then recomputed from the new total.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PreTotalAplicar = .Item("PGR1").Total / d__NOM * DIASPP
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    PreTotalAplicar = .Item("PGR1").Total / d__NOM * DIASPP
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    PreTotalAplicar = .Item("PGR1").Total / d__NOM * DIASPP
                End If
                ' Once the base is 0, the amounts below that are multiplied by d__NOM also come
                ' out as 0, unless captures override them.
                If d__NOM = 0 Then PreTotalAplicar = 0

                TI_ISPT13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PreTotalAplicar)
                TI_ISPT14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PreTotalAplicar)
                TI_ISPT15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PreTotalAplicar)

                PreLimiteInferior = TI_ISPT13.LimiteInferior
                PreCuotaFija = TI_ISPT13.CuotaFija
                PreExcedente = TI_ISPT13.Excedente / 100
                PreImpuesto = (PreTotalAplicar - PreLimiteInferior) * PreExcedente + PreCuotaFija

                ' Scales the monthly tax back to the period. With the 15-day example, a monthly
                ' tax of 600 becomes 600 / 30.4166 × 15 ≈ 295.89.
                .Item("IMP1").Total = PreImpuesto / DIASPP * d__NOM
                ' Unlike PGR1, CRED and 51A, the IMP1 override requires Capturado. It then takes
                ' the first non-zero of Cap1, Cap2, Cap3.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                PreLimiteInferior_SUBS = TI_ISPT14.LimiteInferior
                PreCuotaFija_SUBS = TI_ISPT14.CuotaFija
                PreExcedente_SUBS = TI_ISPT14.Excedente / 100
                ' The amount above the 114 lower limit is multiplied by both the 113 rate and the
                ' 114 rate. The 114 fixed fee is then added, and the sum is scaled by
                ' gPARAMS02.FactorSubcidio.
                PreImpuesto_SUBS = ((PreTotalAplicar - PreLimiteInferior_SUBS) * PreExcedente * PreExcedente_SUBS + PreCuotaFija_SUBS) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = PreImpuesto_SUBS / DIASPP * d__NOM
                ' SUBN receives the unfactored amount minus the factored one, both scaled to the
                ' period. For example, an unfactored 200 with a factor of 0.75 puts 150 into SUBS
                ' and 50 into SUBN before day scaling.
                .Item("SUBN").Total = ((PreTotalAplicar - PreLimiteInferior_SUBS) * PreExcedente * PreExcedente_SUBS + PreCuotaFija_SUBS - PreImpuesto_SUBS) / DIASPP * d__NOM

                PreCuotaFija_CRED = TI_ISPT15.CuotaFija
                ' The credit is the 115 entry's fixed fee, prorated from the monthly days to the
                ' period's days like IMP1 and SUBS.
                .Item("CRED").Total = PreCuotaFija_CRED / DIASPP * d__NOM

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' SUBS counts here together with CRED against IMP1. In d_51_ISPT_Proyecta, by
                ' contrast, only CRED is subtracted.
                ImpuestoFinal = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' A result of exactly 0 takes the Else branch, so both 51 and 51A end at 0 here.
                ' In d_51_ISPT_Proyecta, a zero result leaves them untouched.
                If ImpuestoFinal > 0 Then
                    .Item("51").Total = ImpuestoFinal
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoFinal
                End If

                ' A captured 51 overrides only 51. It does not clear 51A, so both can end
                ' non-zero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' No Capturado check here: any non-zero Cap1, Cap2 or Cap3 on 51A replaces the
                ' computed 51A total.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51B for concepts 30, 21 and 29 when their Reglamento is 86. Each amount's monthly
    ''' share is added to a 30-day salary base, and the extra tax on that share gives an effective
    ''' rate. That rate is applied to the full amount. In special periods the ISPT totals are
    ''' cleared afterwards.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TI_ISPT13 As New CLS_IMPUESTOS
        Dim TI_ISPT13x As New CLS_IMPUESTOS
        Dim TI_ISPT13xx As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim VARIOS As Double
                Dim dnomx As Integer
                Dim d__NOM As Double
                Dim PreTotalAplicar As Double
                Dim par1 As Double
                Dim par1x As Double
                Dim par1z As Double
                Dim isr As Double
                Dim pri As Double
                Dim pri86 As Double
                Dim pri86x As Double
                Dim pri86xx As Double

                pri86 = 0
                pri86x = 0
                pri86xx = 0

                ' The base is always 30 days of the daily wage, whatever the period length. For
                ' example, SueldoDiario 500 gives 15000.
                dnomx = 30
                d__NOM = mTRABAJADOR.SueldoDiario * dnomx
                ' Baseline tax on the salary alone. Each concept's extra tax below is measured
                ' against this object's ISPT.
                TI_ISPT13.CalculoReglamento113SinSubsEmp_(d__NOM)
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B skips the calculation for concept 30 and the 890Z/590Z check.
                    ' The capture also decides 51B's final total further down.
                    If .Item("51B").Capturado Then
                        pri86 = .Item("51B").Cap1
                        GoTo SALTO_86
                    End If
                    ' Worked example: 30 Total 12000, EX30 2000 gives par1x 10000 and par1 = 10000
                    ' / 365 × 30 ≈ 821.92. If ISPT rises from 1800 to 1950, isr is 150, the rate
                    ' is ≈ 0.1825, and pri86 ≈ 1825.
                    par1x = .Item("30").Total - .Item("EX30").Total
                    par1 = par1x / 365 * dnomx
                    PreTotalAplicar = d__NOM + par1
                    TI_ISPT13x.CalculoReglamento113SinSubsEmp_(PreTotalAplicar)
                    isr = TI_ISPT13x.ISPT - TI_ISPT13.ISPT
                    ' A zero monthly share (for example, when the total equals its exempt part)
                    ' gives 0 and avoids dividing by zero.
                    If par1 <> 0 Then
                        pri = isr / par1
                        pri86 = par1x * pri
                    Else
                        pri86 = 0
                    End If

                    ' A non-zero Cap1 on a captured 890Z or 590Z cancels only the portion from
                    ' concept 30. The portions from 21 and 29 still count.
                    If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                        pri86 = 0
                    End If
                Else
                    pri86 = 0
                End If
SALTO_86:
                If .Item("21").Reglamento = 86 Then
                    par1x = .Item("21").Total - .Item("EX21").Total
                    par1 = par1x / 365 * dnomx
                    PreTotalAplicar = d__NOM + par1
                    TI_ISPT13xx.CalculoReglamento113SinSubsEmp_(PreTotalAplicar)
                    isr = TI_ISPT13xx.ISPT - TI_ISPT13.ISPT
                    If par1 <> 0 Then
                        pri = isr / par1
                        pri86x = par1x * pri
                    Else
                        pri86x = 0
                    End If
                Else
                    pri86x = 0
                End If

                ' Unlike concepts 30 and 21, concept 29 has no exempt amount subtracted, so its
                ' whole total is spread and taxed.
                If .Item("29").Reglamento = 86 Then
                    par1x = .Item("29").Total
                    par1 = par1x / 365 * dnomx
                    PreTotalAplicar = d__NOM + par1
                    ' TI_ISPT13xx is reused for concepts 21 and 29. Its ISPT is read right after
                    ' each call, so each difference uses the latest amount.
                    TI_ISPT13xx.CalculoReglamento113SinSubsEmp_(PreTotalAplicar)
                    isr = TI_ISPT13xx.ISPT - TI_ISPT13.ISPT
                    If par1 <> 0 Then
                        pri = isr / par1
                        pri86xx = par1x * pri
                    Else
                        pri86xx = 0
                    End If
                Else
                    pri86xx = 0
                End If

                ' A captured 51B takes Cap1 and bypasses the sum. Otherwise 51B is the sum of the
                ' three portions, floored at 0.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                    GoTo SALTO_SIGUIENTEa
                Else
                    .Item("51B").Total = pri86 + pri86x + pri86xx
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

SALTO_SIGUIENTEa:

                ' Only periods flagged IsEspecial and not IsEspecial2 clear 51A, 51, IMP1 and
                ' CRED. These zeros hold only if the methods that set those totals ran before this
                ' one.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C from PGR3 using the effective tax rate of one calendar month's salary. A negative
    ''' result is moved into concept 800 instead.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim dnomx As Integer
        Dim d__NOM As Double
        Dim Formula As Double = 0
        Dim pgr3 As Double
        Dim pri79 As Double
        Dim TI_ISPT13 As New CLS_IMPUESTOS
        Try
            Dim oC_51c As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            ' When 51C is captured, the first non-zero of Cap1, Cap2, Cap3 is used, or 0 if all
            ' three are zero. No tax is computed.
            If oC_51c.Capturado Then
                If oC_51c.Cap1 <> 0 Then
                    oC_51c.Total = oC_51c.Cap1
                ElseIf oC_51c.Cap2 <> 0 Then
                    oC_51c.Total = oC_51c.Cap2
                ElseIf oC_51c.Cap3 <> 0 Then
                    oC_51c.Total = oC_51c.Cap3
                Else
                    oC_51c.Total = 0
                End If
            Else
                ' Uses the actual number of days in the month of the period's start date, so a
                ' 28-day month gives a smaller base than a 31-day month.
                dnomx = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                d__NOM = mTRABAJADOR.SueldoDiario * dnomx
                TI_ISPT13.CalculoReglamento113SinSubsEmp_(d__NOM)
                ' Formula is the salary base's tax divided by the base itself. For example,
                ' SueldoDiario 400 over 30 days gives 12000, and an ISPT of 1200 gives 0.1.
                Formula = TI_ISPT13.ISPT / d__NOM

                pgr3 = mCONCEPTOS.Item("PGR3").Total

                ' With that 0.1 rate and PGR3 5000, 51C becomes 500. A negative PGR3 gives a
                ' negative pri79, which goes to 800 as a positive amount while 51C is set to 0.
                pri79 = pgr3 * Formula
                If pri79 < 0 Then
                    mCONCEPTOS.Item("800").Total = pri79 * -1
                    oC_51c.Total = 0
                Else
                    oC_51c.Total = pri79
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured 51D into 890Z or 590Z by sign, then wipes 51D. A second call finds
    ''' Capturado False and does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oC_51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If oC_51D.Capturado Then
                If oC_51D.Cap1 <> 0 Then
                    ' The sign of Cap1 picks the target. For example, Cap1 −250 sets 890Z to 250,
                    ' and Cap1 300 sets 590Z to 300. The target's total is overwritten, not added
                    ' to.
                    If oC_51D.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = oC_51D.Cap1 * -1
                    ElseIf oC_51D.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = oC_51D.Cap1
                    End If
                End If
                ' Clears every 51D amount and the capture flag, even when Cap1 was 0. The capture
                ' is consumed once its value has been moved.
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
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 into 51B's total whether or not Capturado is
    ''' set. If all three are zero, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Either uses the captured 51C value, or deducts from every stored balance whose concept key
    ''' is 51C and records the balance left.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only Cap1 counts here. A captured 51C with Cap1 0 ends at 0 even if Cap2 or Cap3
                ' are set.
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If
                Else
                    Dim oSaldo As CLS_SALDOS
                    Dim d As Double
                    Dim dSaldo As Double = 0
                    ' With no balance collection, or no 51C entries in it, neither Total nor Saldo
                    ' is changed.
                    If Not mSALDOS Is Nothing Then
                        For Each oSaldo In mSALDOS
                            If oSaldo.ClaveConcepto = "51C" Then
                                ' Each balance adds the smaller of Saldo and Descuento. Saldo 1000
                                ' with Descuento 300 adds 300 and leaves 700. Saldo 200 with
                                ' Descuento 300 adds 200 and leaves 0.
                                d = oSaldo.Saldo - oSaldo.Descuento
                                ' Total accumulates onto its existing value, and Saldo takes the
                                ' sum of the remainders of all 51C balances.
                                .Item("51C").Total += IIf(d > 0, oSaldo.Descuento, oSaldo.Saldo)
                                dSaldo += IIf(d > 0, d, 0)
                                .Item("51C").Saldo = dSaldo
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_51B_AJUSTE_ISPT_, applied to 51E: the first non-zero capture wins regardless
    ''' of Capturado, and all zeros leave the total unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 even when Cap1 is 0, unlike d_51B_AJUSTE_ISPT_, which falls back
    ''' to Cap2 and Cap3. Exento and Gravado are always reset, captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset rule for 51C: a captured Cap1 becomes the total even if 0, and Exento
    ''' and Gravado always end at 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset rule for 51D. Since d_51D_AjusteAnualIspt clears the 51D capture,
    ''' running that method first leaves nothing here to copy.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset rule for 51E: a captured Cap1 becomes the total, and Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G to a tenth of 01A's total, with no capture check, so any earlier 51G total is
    ''' always overwritten.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TABLA_TMP_XXX As DataTable
            Dim PreLimiteInferior As Double
            Dim PreCuotaFija As Double
            Dim PreExcedente As Double
            Dim PreImpuesto As Double
            Dim PreLimiteInferior_CRED As Double
            Dim PreCuotaFija_CRED As Double
            Dim PreExcedente_CRED As Double
            Dim PreImpuesto_CRED As Double
            Dim PreCalculo As Double
            Dim IMSS As Double
            Dim SUBS As Double
            Dim Dias10 As Double
            Dim ImporteX As Double
            Dim TI_ISPT13 As CLS_TABLAS_IMPUESTOS
            Dim TI_ISPT14 As CLS_TABLAS_IMPUESTOS
            Dim TI_ISPT15 As CLS_TABLAS_IMPUESTOS

            ' For example, 01A 8000 gives 51G 800.
            ImporteX = CONCEPTOS.Item("01A").Total
            Dias10 = ImporteX * 0.1

            CONCEPTOS.Item("51G").Total = Dias10
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset rule for 51H: a captured Cap1 becomes the total, and Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset rule for 51I: a captured Cap1 becomes the total, and Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives 51J from 01A unless 51J is captured. d_51F_IVA_RETENIDO_ reads this total, so this
    ''' method has to run first.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Stored as a negative amount. For example, 01A 1000 gives 51J −160.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives 51F from 51J's current total, so a captured 51J also drives this value.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped. For example, 51J −160 gives −160 /
                    ' 3 × 2 × −1 ≈ 106.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
