' Computes a worker's final settlement as a subclass of CLS_VALRERO. ProcesarCalculoFiniquito
' works through day counters, perceptions, exemptions, tax, social security and other deductions,
' provisions and final totals, all on one CLS_COLLECTION_CONCEPTOS keyed by concept code. The
' formulas here set a concept's Total, Cap1, Exento and Gravado, add taxable remainders to the
' PGR1, PGR2 or PGR3 accumulators and put exempt amounts into EX-prefixed codes, reading whatever
' earlier steps left in the same collection. Other inputs come from the worker, period and
' settlement objects, annual accumulations (mANUALES), balances (mSALDOS), gPARAMS02 parameters
' and the shared MOD_TABLAS tables. The formulas catch their own exceptions and show them in a
' message box, so a failing step leaves its concepts as far as it got and the sequence goes on.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.Reportes
Imports LORVAVEX.ESPIRIT.GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.CALCULO.INCIDENCIAs
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

''' <summary>
''' Settlement formulas built on CLS_VALRERO. Each method reads and writes entries of the shared
''' concept collection by concept code. Later methods read totals written by earlier ones, such
''' as DVAC, DPEND, 42, 45 and EX10, so the call order in ProcesarCalculoFiniquito decides the
''' results. None of these functions returns a value; their output lives in mCONCEPTOS.
''' </summary>
Public Class CLS_VALRERO_fin
    Inherits CLS_VALRERO

    Dim OPERACION As String

    ''' <summary>
    ''' Pays pending days. Only a captured DPEND with a nonzero Cap1 produces days; they are copied
    ''' into 05's Cap1 and priced at SueldoDiario. 05 is treated as fully taxable: whichever branch
    ''' ran, its total is added to PGR1 and its Gravado equals its Total. mANUALES, mSALDOS and
    ''' mTIEMPoEXTRA are not read here.
    ''' </summary>
    Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                Dim Periodo As CLS_PERIODO
                Periodo = mPERIODO


                ' DPEND is zeroed first so that, when nothing is captured, later readers of
                ' DPEND.Total as days (p_40_PremioPuntualidad_fin, p_45_ValesDespensa_FIN,
                ' d_51_ISPT_FIN_, d_52_Imss_fin, d_56_CreditoInfonavit_fin) see 0 instead of a
                ' value left over from before.
                .Item("DPEND").Total = 0.0

                If .Item("DPEND").Capturado Then

                    If .Item("DPEND").Cap1 <> 0.0 Then

                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        ' A period category starting with "S" scales the days by 1.1666 before
                        ' pricing. For example, 6 captured days become 6 × 1.1666 = 6.9996, and at
                        ' a SueldoDiario of 400 the 05 total is 2799.84.
                        If Mid(Periodo.Categoria, 1, 1) = "S" Then
                            .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        End If

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                End If

                ' PGR1 is added to rather than set, so it keeps the taxable amounts that earlier
                ' formulas in the sequence already put there.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime. Code 10 pays (SueldoDiario / 8) × 2 per captured hour, 11 pays the same
    ''' hourly rate × 3 and is fully taxable, and 17 and 18 pay SueldoDiario × 2 per captured unit.
    ''' Codes 10, 17 and 18 share one exemption ceiling, TopeHRSE, which is used up in that order:
    ''' EX10 first, then EX17 within what EX10 left, then EX18 within what both left. Taxable
    ''' remainders go to PGR1 and the three exempt totals are added to EXEN at the end.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim SalarioMinimoZona As Double
                Dim TopeHRSE As Double
                Dim Factor As Integer
                Dim Trabajador As CLS_TRABAJADOR
                Dim Periodo As CLS_PERIODO

                Trabajador = mTRABAJADOR
                Periodo = mPERIODO

                ' 10, 11 and EX10 start from zero. An uncaptured 10 or 11 therefore adds nothing
                ' to PGR1, and EX10 then takes up none of the ceiling shared with 17 and 18.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0

                ' Factor doubles the ceiling when 9 or more double hours are captured: Cap1 = 6
                ' gives Factor 1 and Cap1 = 10 gives Factor 2. It is read from 10's Cap1 even when
                ' 10 is not captured, and it is reused for the 17 and 18 ceilings.
                Factor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then


                    SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo)
                    ' The ceiling is five area minimum wages times Factor. With a minimum wage of
                    ' 200 and Factor 1 it is 1000; with Factor 2 it is 2000.
                    TopeHRSE = SalarioMinimoZona * 5 * Factor

                    ' Hourly pay is the daily salary over 8 hours, doubled. For example,
                    ' SueldoDiario 400 and 6 hours give (400 / 8) × 2 × 6 = 600.
                    .Item("10").Total = (Trabajador.SueldoDiario / 8) * 2 * .Item("10").Cap1


                    ' A worker paid at or below the area minimum has the whole amount exempt, and
                    ' nothing is added to PGR1 for this code.
                    If Trabajador.SueldoDiario <= SalarioMinimoZona Then

                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    ElseIf (.Item("10").Total / 2) <= TopeHRSE Then

                        ' Half the pay is exempt while that half fits under the ceiling. Pay of
                        ' 600 with TopeHRSE 1000 gives EX10 300, and the other 300 goes to PGR1.
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2

                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else

                        ' When half the pay is above the ceiling, the exempt part is the ceiling
                        ' itself and everything over it is taxable. Pay of 3000 with a ceiling of
                        ' 1000 gives EX10 1000 and 2000 to PGR1.
                        .Item("EX10").Total = TopeHRSE
                        .Item("PGR1").Total += (.Item("10").Total - TopeHRSE)

                        .Item("10").Exento = TopeHRSE
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If

                ' Triple hours have no exempt part; 2 hours at SueldoDiario 400 give (400 / 8) × 3
                ' × 2 = 300, all of it added to PGR1.
                If .Item("11").Capturado Then

                    .Item("11").Total = (Trabajador.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0.0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then

                    ' The ceiling is recomputed the same way, with the same Factor, so for the
                    ' same worker and period it equals the one used for 10.
                    SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo)
                    TopeHRSE = SalarioMinimoZona * 5 * Factor


                    ' 17 is priced per unit of Cap1 at twice the full daily salary, not per hour:
                    ' 2 units at 400 give 1600.
                    .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1


                    If Trabajador.SueldoDiario <= SalarioMinimoZona Then

                        .Item("EX17").Total = .Item("17").Total

                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= TopeHRSE Then

                        ' Half of 17 is exempt only if it fits under the ceiling together with
                        ' EX10, so the exemption already granted to 10 shrinks what 17 can get.
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2

                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else

                        ' 17 takes what EX10 left of the ceiling. For example, with EX10 300,
                        ' TopeHRSE 1000 and 17 at 1600, the test 800 + 300 ≤ 1000 fails, so EX17 =
                        ' 1000 − 300 = 700 and 1600 − 700 = 900 goes to PGR1.
                        .Item("EX17").Total = TopeHRSE - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)

                        .Item("17").Exento = TopeHRSE - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If

                End If

                If .Item("18").Capturado Then

                    SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo)
                    TopeHRSE = SalarioMinimoZona * 5 * Factor

                    ' 18 follows the same pricing as 17, SueldoDiario × 2 per unit of Cap1.
                    .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1

                    If Trabajador.SueldoDiario <= SalarioMinimoZona Then

                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= TopeHRSE Then

                        ' Half of 18 is exempt only if it fits under the ceiling together with
                        ' both EX10 and EX17.
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2

                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else

                        ' 18 gets whatever EX10 and EX17 left. Continuing the example, EX10 300
                        ' and EX17 700 use the whole ceiling of 1000, so EX18 is 0 and all of 18
                        ' goes to PGR1.
                        .Item("EX18").Total = TopeHRSE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)

                        .Item("18").Exento = TopeHRSE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If

                End If

                ' EXEN is added to, not set, so it keeps exempt amounts that earlier formulas
                ' wrote and gains this method's three EX totals on top.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation (20A) and vacation premium (21). The worker's absence table is first
    ''' counted over the exit year, or from the hire date when that is later. A captured 20A is read
    ''' as an amount (Cap2) or days (Cap1). Otherwise, unless the key is "EXTRA", days accrue from
    ''' the last anniversary to the exit date at PrestacionVacaciones / 365 a day. The days go into
    ''' DVAC, the amount into PGR1, 21 follows from 20A, and 21's exempt part is capped at 15 area
    ''' minimum wages less what was exempt earlier in the year.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As CLS_FINIQUITO,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        ' Both counts stay zero when the worker has no absence table, and then no days are
        ' deducted below.
        Dim FaltasInjustificadas As Integer
        Dim Incapacidades As Integer

        With mTRABAJADOR

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO
            Manuales = mANUALES

            Try
                ' The absence count starts on 1 January of the year of the exit date, or on
                ' the hire date when that is later.
                Dim FechaIngreso As DateTime = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                If mFINIQUITO.FechaIngreso >= FechaIngreso Then
                    FechaIngreso = mFINIQUITO.FechaIngreso
                End If

                ''*********** CALCULO DIAS
                Dim diasTrab As Integer
                Dim stringquery As String
                Dim rows() As DataRow

                Dim dt As DataTable
                dt = .GetAusentismos()

                If Not dt Is Nothing Then

                    ' Absences of kinds F, P, X and S inside the window are counted. The window is
                    ' written as # date literals in month/day/year order for DataTable.Select.
                    stringquery = "(fecha_ausentismo>=#" & Format(FechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                    rows = dt.Select(stringquery)
                    FaltasInjustificadas = rows.Length

                    stringquery = "(fecha_ausentismo>=#" & Format(FechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                    rows = dt.Select(stringquery)
                    Incapacidades = rows.Length

                End If
                ''*********** FIN CALCULO


                If Conceptos.Item("20A").Capturado Then

                    ' This branch chain tells Cap1 (days) from Cap2 (amount). An amount alone
                    ' becomes the total. Days alone are paid at the daily salary, added to DVAC
                    ' and copied to 21 as its days. Both zero clears 20A, DVAC and 21's days. When
                    ' both are nonzero, none of the branches runs and 20A keeps the total it had.
                    If Conceptos.Item("20A").Cap2 <> 0.0 And Conceptos.Item("20A").Cap1 = 0.0 Then '***  Si capturan Monto y dias cal =0

                        Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap2

                    ElseIf Conceptos.Item("20A").Cap1 <> 0.0 And Conceptos.Item("20A").Cap2 = 0.0 Then

                        Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                        ' DVAC is added to rather than set; d_51_ISPT_FIN_ and d_52_Imss_fin read
                        ' it as days.
                        Conceptos.Item("DVAC").Total += Conceptos.Item("20A").Cap1

                        Conceptos.Item("21").Cap1 = Conceptos.Item("20A").Cap1

                    ElseIf Conceptos.Item("20A").Cap1 = 0.0 And Conceptos.Item("20A").Cap2 = 0.0 Then

                        Conceptos.Item("20A").Total = 0.0
                        ' With both captures zero, DVAC is reset outright, which discards days
                        ' that an earlier formula may have added to it.
                        Conceptos.Item("DVAC").Total = 0.0
                        Conceptos.Item("21").Cap1 = 0.0

                    End If

                    Conceptos.Item("PGR1").Total += Conceptos.Item("20A").Total

                    Conceptos.Item("20A").Exento = 0.0
                    Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento


                    ' A nonzero 20A sets 21 to the worker's premium percent of the 20A amount: 20A
                    ' of 2000 with f_pvaca 25 gives 21 = 500.
                    If Conceptos.Item("20A").Total <> 0.0 Then
                        Conceptos.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        Conceptos.Item("21").Total = (Conceptos.Item("20A").Total * (mTRABAJADOR.f_pvaca / 100))
                    End If

                Else

                    ' Not captured: the key "EXTRA" (after trimming) skips the proportional
                    ' calculation, leaving 20A and 21 as they were before the exemption step
                    ' below.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        Dim Faltas As Double = 0.0
                        ' fnUltimoAniversario gives the hire date's last anniversary. If the exit
                        ' date falls before it, the anniversary one year earlier is used, so the
                        ' window starts on or before the exit date.
                        Dim dFechaAnterior As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < dFechaAnterior Then
                            dFechaAnterior = DateAdd(DateInterval.Year, -1, dFechaAnterior)
                        End If

                        ' Days are counted inclusively: from an anniversary on 10 March to an exit
                        ' on 10 March is 1 day, and to 9 September is 184.
                        Dim DiasAniversario As Integer = DateDiff(DateInterval.Day, dFechaAnterior, mFINIQUITO.FechaBaja) + 1

                        ' A positive Dias_AntiguedadVig replaces the computed count before any
                        ' absences are subtracted.
                        If .Dias_AntiguedadVig > 0 Then
                            DiasAniversario = .Dias_AntiguedadVig
                        End If

                        'Descontar las incapacidades para que sea válido el cálculo
                        'de las vacaciones ya que no se disfrutan.
                        If Not (mTRABAJADOR.TipoFactor = "CE" Or mTRABAJADOR.TipoFactor = "SA" Or mTRABAJADOR.TipoFactor = "SE" Or mTRABAJADOR.TipoFactor = "CH") Then

                            ' Factor types other than CE, SA, SE and CH deduct both unexcused
                            ' absences and disabilities, but only on payroll types 3, 5 and 6. On
                            ' any other payroll type they deduct nothing.
                            If Periodo.TipoNomina = "3" Or Periodo.TipoNomina = "5" Or Periodo.TipoNomina = "6" Then
                                DiasAniversario -= (FaltasInjustificadas + Incapacidades)
                            End If

                        Else
                            ' The factor types CE, SA, SE and CH deduct unexcused absences only,
                            ' whatever the payroll type.
                            DiasAniversario -= FaltasInjustificadas
                        End If

                        ' Daily accrual is the yearly vacation entitlement spread over 365 days.
                        ' PrestacionVacaciones 12 and 184 days less 2 absences give 12 / 365 × 182
                        ' ≈ 5.98 days.
                        Dim DiasProporcion As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim DiasVacas As Double
                        DiasVacas = Faltas
                        DiasVacas += DiasProporcion * DiasAniversario

                        Dim ValViv As Double
                        Dim ValPrima As Double
                        ValViv = (DiasVacas * mTRABAJADOR.SueldoDiario)
                        ValPrima = ((ValViv + Conceptos.Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100))

                        ' 20A's days, 20A's amount, DVAC and PGR1 are all written from the same
                        ' DiasVacas, so they agree with each other.
                        Conceptos.Item("DVAC").Total += DiasVacas
                        Conceptos.Item("20A").Cap1 = DiasVacas
                        Conceptos.Item("20A").Total = ValViv

                        Conceptos.Item("PGR1").Total += ValViv

                        Conceptos.Item("20A").Exento = 0.0
                        Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento


                        ' This block runs only when 20A is not captured, but 21 may still be
                        ' captured on its own. Its options are checked in order: days (Cap1) at
                        ' daily salary and premium percent, a percent (Cap2) of the computed 20A
                        ' amount, or a fixed amount (Cap3).
                        If Conceptos.Item("21").Capturado Then
                            If Conceptos.Item("21").Cap1 <> 0.0 Then

                                Conceptos.Item("21").Total = Conceptos.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                Conceptos.Item("21").Cap2 = mTRABAJADOR.f_pvaca

                            ElseIf Conceptos.Item("21").Cap2 <> 0.0 Then

                                Conceptos.Item("21").Total = Conceptos.Item("20A").Total * (Conceptos.Item("21").Cap2 / 100)

                            ElseIf Conceptos.Item("21").Cap3 <> 0.0 Then

                                Conceptos.Item("21").Total = Conceptos.Item("21").Cap3

                            End If

                        Else
                            ' An uncaptured 21 follows the computed days. For example, 5.98 days
                            ' at 400 with f_pvaca 25 give 5.98 × 400 × 0.25 = 598.
                            Conceptos.Item("21").Cap1 = DiasVacas
                            Conceptos.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            Conceptos.Item("21").Total = DiasVacas * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                        End If

                    End If

                End If


                ' The exemption runs after either branch. It also runs for "EXTRA" settlements
                ' whenever 21 already holds a positive total.
                If Conceptos.Item("21").Total > 0 Then

                    Dim TopeExentoVacas As Double

                    Dim PVacaExe As Double

                    ' The yearly exempt ceiling is 15 area minimum wages: a minimum of 200 gives
                    ' 3000.
                    TopeExentoVacas = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, Periodo) * 15


                    If Not mANUALES Is Nothing Then

                        Dim Pe21Dom As CLS_CONCEPTO
                        Pe21Dom = mANUALES.Item("EX21")

                        ' At the start of the year the full ceiling is available. Otherwise the
                        ' EX21 accumulated this year is subtracted, and the result is floored at
                        ' zero.
                        If mPERIODO.IsAnioInicio Then
                            PVacaExe = TopeExentoVacas
                        Else
                            PVacaExe = TopeExentoVacas - Pe21Dom.AcumuladoAnual
                        End If

                        If PVacaExe < 0.0 Then PVacaExe = 0.0

                        ' The exempt part is the smaller of the remaining ceiling and 21, and only
                        ' the excess reaches PGR1. A ceiling of 3000 with 700 already accumulated
                        ' leaves 2300, so a premium of 2500 gives EX21 2300 and 200 taxable.
                        If PVacaExe > Conceptos.Item("21").Total Then

                            Conceptos.Item("EX21").Total = Conceptos.Item("21").Total

                            Conceptos.Item("21").Exento = Conceptos.Item("21").Total

                            Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                        Else

                            Conceptos.Item("EX21").Total = PVacaExe

                            Conceptos.Item("PGR1").Total += (Conceptos.Item("21").Total - PVacaExe)

                            Conceptos.Item("21").Exento = PVacaExe

                            Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                        End If

                    Else   'Cuando No existe saldos anteriores pero si es gravable 2009 
                        ' Without annual figures nothing is subtracted, and the full 15-wage
                        ' ceiling applies to this premium.
                        If Conceptos.Item("21").Total > TopeExentoVacas Then

                            Conceptos.Item("EX21").Total = TopeExentoVacas

                            Conceptos.Item("PGR1").Total += (Conceptos.Item("21").Total - TopeExentoVacas)

                            Conceptos.Item("21").Exento = TopeExentoVacas

                            Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                        Else

                            Conceptos.Item("EX21").Total = Conceptos.Item("21").Total

                            Conceptos.Item("21").Exento = Conceptos.Item("21").Total

                            Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                        End If

                    End If

                End If


            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Vacation premium when 21 is captured. An all-zero capture clears it. Otherwise Cap3 is an
    ''' amount, Cap1 is days at daily salary × f_pvaca percent, and Cap2 is a percent of the 20A
    ''' amount; Cap3 is checked first here, unlike in p_20A_VacacionesProporcion. The exempt part is
    ''' the smaller of 21 and 15 area minimum wages, with no reduction for earlier exempt amounts,
    ''' and the excess is added to PGR1. An uncaptured 21, unless the key is "EXTRA", is handed to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim SalarioMinimoZona As Double
                Dim Trabajador As CLS_TRABAJADORc
                Dim Periodo As CLS_PERIODO
                Dim Acumulados As CLS_COLLECTION_CONCEPTOS

                Trabajador = mTRABAJADOR
                Periodo = mPERIODO
                Acumulados = mCONCEPTOSANUALES

                If .Item("21").Capturado Then

                    If .Item("21").Cap1 = 0.0 And .Item("21").Cap2 = 0.0 And .Item("21").Cap3 = 0.0 Then
                        .Item("21").Total = 0.0
                        .Item("21").Cap2 = 0.0
                    Else
                        If .Item("21").Cap3 <> 0.0 Then

                            .Item("21").Total = .Item("21").Cap3

                        ElseIf .Item("21").Cap1 <> 0.0 Then

                            .Item("21").Total = .Item("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                            .Item("21").Cap2 = Trabajador.f_pvaca

                        ElseIf .Item("21").Cap2 <> 0.0 Then

                            ' The percent option reads 20A.Total, so p_20A_VacacionesProporcion
                            ' must already have run: 20A of 2000 with Cap2 25 gives 500.
                            .Item("21").Total = .Item("20A").Total * (.Item("21").Cap2 / 100)

                        End If
                    End If

                    ' Despite its name, SalarioMinimoZona holds the exempt ceiling here, already
                    ' multiplied by 15.
                    SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo) * 15

                    If .Item("21").Total > SalarioMinimoZona Then

                        .Item("EX21").Total = SalarioMinimoZona

                        .Item("PGR1").Total += (.Item("21").Total - SalarioMinimoZona)

                        .Item("21").Exento = SalarioMinimoZona

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else

                        .Item("EX21").Total = .Item("21").Total

                        .Item("21").Exento = .Item("21").Total

                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else


                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = Trabajador.f_pvaca

                            p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, mCONCEPTOS, mCONCEPTOSANUALES)

                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional year-end bonus (30). A captured value is days (Cap1) at the daily salary,
    ''' or an amount (Cap2). Otherwise, unless the settlement is "EXTRA", days accrue from
    ''' 1 January of the year of termination, or the later hire date, to termination. The exempt
    ''' part is capped at 30 minimum wages less what was already exempt this year. The taxable
    ''' part goes to PGR2.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS

                Dim DiasTrabajados As Integer
                Dim DiasTrabajadosP As Integer
                Dim TopeExentoAguinaldo As Double
                Dim dFechaInicio As Date

                Dim FaltasInjustificadas As Integer

                Dim Trabajador As CLS_TRABAJADOR
                Dim Periodo As CLS_PERIODO
                Trabajador = mTRABAJADOR
                Periodo = mPERIODO

                If .Item("30").Capturado Then

                    ' Days in Cap1 take precedence over an amount in Cap2, and both zero clears
                    ' 30. The exemption below still runs on the captured total.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * Trabajador.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0
                    End If

                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        ' The accrual window starts on 1 January of the exit year, or on the hire
                        ' date when the worker joined during that year.
                        dFechaInicio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)


                        If mFINIQUITO.FechaIngreso >= dFechaInicio Then
                            dFechaInicio = mFINIQUITO.FechaIngreso
                        End If

                        Dim DiasAguin As Double

                        ''*********** CALCULO DIAS
                        Dim dt As DataTable
                        Dim stringquery As String
                        Dim rows() As DataRow

                        dt = Trabajador.GetAusentismos()

                        If Not dt Is Nothing Then

                            ' Only unexcused kinds F, P, X and S are counted here; disabilities
                            ' (I) are not deducted from the bonus days.
                            stringquery = "(fecha_ausentismo>=#" & Format(dFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rows = dt.Select(stringquery)
                            FaltasInjustificadas = rows.Length
                        End If

                        ' Days are counted inclusively, and a positive Dias_AntiguedadVig replaces
                        ' the count before absences are subtracted.
                        DiasTrabajadosP = CInt(DateDiff(DateInterval.Day, dFechaInicio, mFINIQUITO.FechaBaja) + 1)
                        If Trabajador.Dias_AntiguedadVig > 0 Then
                            DiasTrabajadosP = Trabajador.Dias_AntiguedadVig
                        End If

                        DiasTrabajadosP = DiasTrabajadosP - (FaltasInjustificadas)

                        DiasAguin = Trabajador.PrestacionAguinaldo / 365

                        DiasTrabajados = DiasTrabajadosP

                        Dim TotAguinaldo As Double
                        ' For example, PrestacionAguinaldo 15 with 182 net days gives 15 / 365 ×
                        ' 182 ≈ 7.48 days, which at 400 a day is about 2991.78. The days are
                        ' stored in Cap1 and the amount in Total.
                        TotAguinaldo = (DiasAguin * DiasTrabajados) * Trabajador.SueldoDiario
                        .Item("30").Cap1 = DiasAguin * DiasTrabajados
                        .Item("30").Total = TotAguinaldo
                    End If
                End If

                ' The ceiling is 30 area minimum wages less the EX30 already accumulated this
                ' year, floored at zero. For example, 30 × 200 = 6000 less 4000 leaves 2000. A
                ' bonus of 2991.78 then gives EX30 2000 and 991.78 added to PGR2.
                TopeExentoAguinaldo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' mANUALES is read without a Nothing check here, unlike in
                ' p_20A_VacacionesProporcion.
                TopeExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual


                TopeExentoAguinaldo = IIf(TopeExentoAguinaldo < 0.0, 0.0, TopeExentoAguinaldo)

                If .Item("30").Total > TopeExentoAguinaldo Then

                    .Item("EX30").Total = TopeExentoAguinaldo

                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = TopeExentoAguinaldo

                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else

                    ' Below the ceiling the whole bonus is exempt, and the PGR2 addition on the
                    ' next line is zero.
                    .Item("EX30").Total = .Item("30").Total

                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total

                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 32's days (Cap1) and amount. Captured values, except on key F05, are checked in order:
    ''' days at the daily salary, Cap2 as an amount, then Cap3 as an amount. Otherwise the
    ''' settlement's fields are tried in order: AntiguedadMonto, IndemnizacionMeses × 30 days,
    ''' IndeminizacionDias, AntiguedadDias, and the first nonzero one wins. On F05 the same fields
    ''' are priced with 32's Cap3 as the daily rate. The exempt and taxable split is left to
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO)
        Try


            With mCONCEPTOS.Item("32")


                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then   '-- No aplica sueldo vigente para F05

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then

                            ' An amount is turned back into days for Cap1: 30000 at 500 a day
                            ' gives Cap1 60.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months at 500 a day give 90 days and
                            ' 45000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)

                        End If

                    Else

                        ' Key F05 prices the same fields at 32's Cap3 instead of SueldoDiario; an
                        ' amount of 30000 with Cap3 600 gives Cap1 50.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias * .Cap3)

                        End If
                    End If

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 32A. A captured Cap1 or Cap2 is taken as an amount. Otherwise days are (AntiguedadDias
    ''' / 365) × (Antiguedad × 365), which reduces to AntiguedadDias × Antiguedad: 20 and 3 give 60
    ''' days, or 30000 at 500 a day. The whole total is added to PGR3 with Exento 0, and
    ''' c_EXENTOS_INDEMNIZACION_, which runs later, replaces Exento and Gravado with 32A's share of
    ''' the indemnity exemption.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS

                Dim SalarioMinimoZona As Double
                SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS.Item("32A").Capturado Then


                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0.0
                    End If

                Else
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))

                End If

                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0.0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 32B only from capture, with Cap1 and then Cap2 read as amounts. An uncaptured 32B keeps
    ''' the total it already had. Whatever total results is added to PGR2 and treated as fully
    ''' taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0.0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets premium 33. The daily base is the smaller of SueldoDiario and twice the area minimum
    ''' wage. A captured Cap1 is days at that base, and Cap2 is an amount. Uncaptured, the premium
    ''' is paid only from an Antiguedad of 15 upward, as base × PrimaAntiguedad × Antiguedad. For
    ''' example, a minimum of 200 caps a 500 salary at 400, and 12 × 16 then gives 76800. Below 15,
    ''' 33 is left unchanged.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SalarioMinimoZona As Double

            SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimoZona * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimoZona * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0
                End If

            Else
                If mTRABAJADOR.Antiguedad >= 15 Then
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimoZona * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((SalarioMinimoZona * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad)

                    End If
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Punctuality premium 40. Captured Cap1, Cap2 or Cap3 is taken as an amount, checked in that
    ''' order. Otherwise the payable days are DVIG, DPEND, DIASC and 20's Cap1, less every absence
    ''' and disability counter. They are priced at SueldoDiario and multiplied by a rate from
    ''' gPARAMS02 that depends on whether CategoriaFactor is "C". For example, 14 days at 400 with a
    ''' rate of 0.1 give 560. The premium is fully taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad_fin( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim iFactor As Double

        Dim Inp As Double
        Dim SalMin As Double
        Dim Total As Double
        Dim ConceptoCap As Double

        Try
            iFactor = 1.16

            SalMin = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("40")

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ConceptoCap = gPARAMS02.PremioPuntualidadCp
                Else
                    ConceptoCap = gPARAMS02.PremioPuntualidadSp
                End If

                If .Capturado Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0.0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0.0
                    End If


                Else
                    Inp = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("20").Cap1)
                    Inp -= mCONCEPTOS.Item("DINCAP").Total
                    Inp -= mCONCEPTOS.Item("DIASF").Total
                    Inp -= mCONCEPTOS.Item("DIASJ").Total
                    Inp -= mCONCEPTOS.Item("DIASM").Total
                    Inp -= mCONCEPTOS.Item("DIAST").Total
                    Inp -= mCONCEPTOS.Item("DIASP").Total
                    Inp -= mCONCEPTOS.Item("DIASR").Total
                    Inp -= mCONCEPTOS.Item("DIASS").Total
                    Inp -= mCONCEPTOS.Item("DIASX").Total

                    Total = mTRABAJADOR.SueldoDiario * Inp

                    ' ConceptoCap is used as a multiplier on the amount, so the parameter holds a
                    ' fraction of pay rather than a fixed amount.
                    .Total = Total * ConceptoCap

                    'Si labora y tiene faltas injustificadas No disfruta de Premio De Puntualidad
                    If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then
                        .Total = 0.0
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Savings fund return 44. A captured Cap1, Cap2 or Cap3 becomes the total and is fully exempt.
    ''' Otherwise the total is the balance under saldo code 54 plus this settlement's 42 total, also
    ''' fully exempt. EX44 is assigned, not added to, so this method must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt amount.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If

                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' Without a 54 balance the total keeps its prior value before 42 is added. A
                    ' balance of 8000 and 42 of 500 give 8500.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                    .Exento = .Total

                    ' A captured 44A adds to the EX44 set by p_44_LiquidacionFondoAhorroTrabajador.
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
                    ' Same rule with saldo code 54A and 42. For example, 7000 + 500 = 7500 is
                    ' added to EX44 on top of the 8500 set by 44, giving 16000.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Pantry vouchers 45, fully taxable here. Working days are vigente, DFXV, pending and
    ''' paid-leave days less every absence counter. The ceiling is the area minimum × 30.4 rounded
    ''' to whole units, prorated by working days over the calendar days of the month the period
    ''' starts in, and rounded again. An uncaptured 45 is SueldoDiario × days × a voucher rate
    ''' chosen by worker type, rounded and capped at that ceiling; a captured 45 is Cap1. In both
    ''' cases EX49 is 0 and the whole of 45 goes to PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim iFactor As Double
        Dim MaxTopeDiarioVales As Double
        Dim DiasDelMes, PrestacionAguinaldo As Integer, DiasAguinaldo As Double, TopeExentoAguinaldo As Double
        Dim DiasTrabajados As Double, DiasTrabajadosP As Double

        Dim FacVales As Double
        Dim PVales As Double
        Dim PVExento As Double
        Dim PVGravado As Double
        Dim TravaAcum As Double
        Dim SDmin As Double
        Dim Faj As Double
        Dim Prs As Double


        Dim PE49Dom As Double

        Dim Trabajador As CLS_TRABAJADORc

        Try
            Dim Periodo As CLS_PERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Periodo = mPERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            iFactor = 1.16

            With mCONCEPTOS

                DiasTrabajados = _
                        .Item("DVIG").Total + _
                        .Item("DFXV").Total + _
                        .Item("DPEND").Total + _
                        .Item("DIASC").Total

                DiasTrabajados -= .Item("DINCAP").Total
                DiasTrabajados -= .Item("DIASF").Total
                DiasTrabajados -= .Item("DIASJ").Total
                DiasTrabajados -= .Item("DIASM").Total
                DiasTrabajados -= .Item("DIAST").Total
                DiasTrabajados -= .Item("DIASP").Total
                DiasTrabajados -= .Item("DIASR").Total
                DiasTrabajados -= .Item("DIASS").Total
                DiasTrabajados -= .Item("DIASX").Total

                ' Proration uses the calendar length of the period's starting month, 28 to 31
                ' days, rather than the 30.4 used for the monthly ceiling.
                DiasDelMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

                SDmin = gPARAMS02.SalarioMinimoZona

                'FACTOR DE 30.4 mES
                MaxTopeDiarioVales = (SDmin * 30.4)

                ' Fractions above one half round up, and others, including exactly .5, are
                ' dropped: 200 × 30.4 = 6080 stays 6080.
                If MaxTopeDiarioVales - Convert.ToDouble(Decimal.Truncate(CDec(MaxTopeDiarioVales))) > 0.5 Then
                    MaxTopeDiarioVales = Convert.ToDouble(Decimal.Add(Decimal.Truncate(CDec(MaxTopeDiarioVales)), Decimal.One))
                Else
                    MaxTopeDiarioVales = Convert.ToDouble(Decimal.Truncate(CDec(MaxTopeDiarioVales)))
                End If

                ' For example, 6080 / 31 × 15 = 2941.935, which the next step rounds up to 2942.
                MaxTopeDiarioVales = MaxTopeDiarioVales / DiasDelMes * DiasTrabajados

                If MaxTopeDiarioVales - Convert.ToDouble(Decimal.Truncate(CDec(MaxTopeDiarioVales))) > 0.5 Then
                    MaxTopeDiarioVales = Convert.ToDouble(Decimal.Add(Decimal.Truncate(CDec(MaxTopeDiarioVales)), Decimal.One))
                Else
                    MaxTopeDiarioVales = Convert.ToDouble(Decimal.Truncate(CDec(MaxTopeDiarioVales)))
                End If

            End With

            With mCONCEPTOS

                If .Item("45").Capturado Then

                    .Item("45").Total = .Item("45").Cap1

                    PVExento = 0
                    .Item("45").Exento = PVExento
                    .Item("45").Gravado = .Item("45").Total - PVExento

                    .Item("EX49").Total = PVExento
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                    .Item("49").Exento = PVExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else

                    'MONTO
                    Prs = 0.0

                    .Item("45").Total = 0.0

                    PVales = 0.0

                    ' A worker type starting with "S" uses ValesDespensaSp; any other type uses
                    ' ValesDespensaCp.
                    If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PVales = gPARAMS02.ValesDespensaSp
                    Else
                        PVales = gPARAMS02.ValesDespensaCp
                    End If

                    ' For example, 400 × 15 days × a rate of 0.1 gives 600, which stays under the
                    ' ceiling of 2942.
                    Prs = Trabajador.SueldoDiario * DiasTrabajados * PVales

                    If Prs - Convert.ToDouble(Decimal.Truncate(CDec(Prs))) > 0.5 Then
                        Prs = Convert.ToDouble(Decimal.Add(Decimal.Truncate(CDec(Prs)), Decimal.One))
                    Else
                        Prs = Convert.ToDouble(Decimal.Truncate(CDec(Prs)))
                    End If

                    If Prs > MaxTopeDiarioVales Then
                        Prs = MaxTopeDiarioVales
                    End If

                    .Item("45").Total = Prs

                    PVExento = 0
                    .Item("45").Exento = PVExento
                    .Item("45").Gravado = .Item("45").Total - PVExento

                    .Item("EX49").Total = PVExento
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                    ' 49's Exento is zeroed and its Gravado reset to its total, alongside the zero
                    ' EX49 that feeds EXEN.
                    .Item("49").Exento = PVExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & Trabajador.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Savings fund 49Y. A captured Cap1, Cap2 or Cap3 becomes the amount, checked in that order.
    ''' Otherwise the balance under saldo code 64 is used, and the total is left unchanged when
    ''' there is no such balance. No exemption or PGR accumulator is written here.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS

                Dim con49Y As CLS_CONCEPTO
                con49Y = .Item("49Y")

                Conceptos = mCONCEPTOS

                With con49Y
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        If Not mSALDOS.Item("64") Is Nothing Then
                            .Total = mSALDOS.Item("64").Saldo
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest 49Z is set only from a capture (Cap1, Cap2 or Cap3 in order); an uncaptured 49Z
    ''' keeps the total it already had.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS

                Dim con49Z As CLS_CONCEPTO
                con49Z = .Item("49Z")

                Conceptos = mCONCEPTOS
                With con49Z
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds income tax by projecting the period to DiasProyecta days. dSueldoNormal is the
    ''' days paid in the period (DVIG + DVAC + DPEND). Outside month end, PGR1 / days × DiasProyecta
    ''' is looked up in table 113, and the tax (cuota fija plus the excess over the lower limit at
    ''' the table percent) is scaled back to the period's days. Credit from table 115's cuota fija
    ''' is prorated the same way. A positive difference goes to 51; otherwise it goes to 51A. A
    ''' captured value overrides IMP1, CRED, 51 and 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim InputA114 As Double
            Dim FA114 As Double
            Dim InputA113 As Double
            Dim LiquidacionPesos As Double
            Dim FA113FA As Double
            Dim FA113LI As Double
            Dim FA113CF As Double
            Dim FA113PE As Double
            Dim FA115BCF As Double
            Dim FA115BPE As Double
            Dim FA113CI As Double
            Dim FA114CI As Double

            With mTRABAJADOR
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Conceptos = mCONCEPTOS
                Dim Periodo As CLS_PERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Periodo = mPERIODO
                Anuales = mANUALES

                Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
                Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
                Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS

                Dim DiasProyecta As Double
                Dim dSueldoNormal As Double
                Dim dSueldoViaje As Double
                Dim dSueldoPromedio As Double

                DiasProyecta = gPARAMS02.DiasProyecta

                dSueldoNormal = Conceptos.Item("DVIG").Total + Conceptos.Item("DVAC").Total + Conceptos.Item("DPEND").Total
                dSueldoViaje = Anuales.Item("DVIG").AcumuladoMensual + Anuales.Item("DVAC").AcumuladoMensual + Anuales.Item("DPEND").AcumuladoMensual
                dSueldoPromedio = dSueldoNormal + dSueldoViaje

                If Periodo.IsMesFin Then
                    ' At month end the month's accumulated PGR1 plus this PGR1 is taxed as it
                    ' stands, without projection.
                    InputA113 = Anuales.Item("PGR1").AcumuladoMensual + Conceptos.Item("PGR1").Total
                Else
                    'ultimo calculo 09Ene09
                    If dSueldoNormal > 0.0 Then
                        ' Example: PGR1 3000 over 10 days with DiasProyecta 30 projects to 9000.
                        ' If no days were paid, the input is 0.
                        InputA113 = (Conceptos.Item("PGR1").Total / dSueldoNormal) * DiasProyecta
                    Else
                        InputA113 = 0.0
                    End If
                End If

                ' A captured PGR1 (Cap1, then Cap2, then Cap3) replaces the total and is projected
                ' even at month end.
                If Conceptos.Item("PGR1").Cap1 <> 0.0 Then

                    Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap1
                    InputA113 = (Conceptos.Item("PGR1").Total / dSueldoNormal) * DiasProyecta

                ElseIf Conceptos.Item("PGR1").Cap2 <> 0 Then

                    Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap2
                    InputA113 = (Conceptos.Item("PGR1").Total / dSueldoNormal) * DiasProyecta

                ElseIf Conceptos.Item("PGR1").Cap3 <> 0 Then

                    Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap3
                    InputA113 = (Conceptos.Item("PGR1").Total / dSueldoNormal) * DiasProyecta

                End If

                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(InputA113)           '/*Tabla de impuestos considerando todos los acumulados*/ 
                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(InputA113)           '/*Tabla Subsidios para el Empleo*/
                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(InputA113)           '/*Tabla Credito al Salario*/

                FA113LI = TablaImpuestos113.LimiteInferior
                FA113CF = TablaImpuestos113.CuotaFija
                FA113PE = TablaImpuestos113.Excedente / 100.0
                ' With a lower limit of 8000, a cuota fija of 700 and 20 percent, the input 9000
                ' gives (9000 − 8000) × 0.2 + 700 = 900 for the projected period.
                FA113FA = (InputA113 - FA113LI) * FA113PE + FA113CF

                ' Scaled back to the real days: 900 / 30 × 10 = 300. A table 115 cuota fija of 150
                ' likewise gives a CRED of 50, so 51 ends at 250.
                Conceptos.Item("IMP1").Total = ((FA113FA / DiasProyecta) * dSueldoNormal)

                If Conceptos.Item("IMP1").Capturado Then
                    Conceptos.Item("IMP1").Total = Conceptos.Item("IMP1").Cap1
                End If

                Conceptos.Item("SUBS").Total = 0.0

                FA115BCF = TablaImpuestos115.CuotaFija
                '/*Regla 2.3.19. de la Anexo 8*/
                '/*En el calculo del Subsidio se utilizan Dias del Periodo*/
                Conceptos.Item("CRED").Total = ((FA115BCF / DiasProyecta) * dSueldoNormal)
                If Conceptos.Item("CRED").Capturado Then
                    Conceptos.Item("CRED").Total = Conceptos.Item("CRED").Cap1
                End If

                LiquidacionPesos = Conceptos.Item("IMP1").Total - Conceptos.Item("CRED").Total

                ' A net of exactly zero takes the Else branch and leaves both 51 and 51A at 0.
                If LiquidacionPesos > 0.0 Then
                    Conceptos.Item("51").Total = LiquidacionPesos
                    Conceptos.Item("51A").Total = 0.0
                Else
                    Conceptos.Item("51").Total = 0.0
                    Conceptos.Item("51A").Total = LiquidacionPesos
                End If

                If Conceptos.Item("51").Capturado Then
                    Conceptos.Item("51").Total = Conceptos.Item("51").Cap1
                End If

                If Conceptos.Item("51A").Capturado Then
                    Conceptos.Item("51A").Total = Conceptos.Item("51A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Withholds tax on a monthly cumulative basis. This settlement's PGR1 plus the PGR1 already
    ''' accumulated in the month is taxed with table 113, and the month's accumulated IMP1 is
    ''' subtracted, so IMP1 holds only the increment. CRED is table 115's cuota fija less the
    ''' month's accumulated CRED. A positive net goes to 51. A negative net is not paid out; instead
    ''' CRED is set to IMP1. A captured 51 or 51A is applied last and zeroes the other.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Input As Double
            Dim BaseGrav As Double
            Dim FA113Liq As Double
            Dim FA113LI As Double
            Dim FA113CF As Double
            Dim FA113Prct As Double
            Dim FA115BCF As Double

            With mTRABAJADOR

                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Periodo As CLS_PERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
                Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
                Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
                Dim Meses As Integer


                Conceptos = mCONCEPTOS
                Periodo = mPERIODO
                Anuales = mANUALES

                Meses = (Periodo.SecuenciasMes - Periodo.SecuenciaActual) + 1
                If Meses <= 0 Then Meses = 1

                ' A captured PGR1 is taxed alone, without adding the month's accumulated PGR1.
                If Conceptos.Item("PGR1").Capturado Then
                    Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap1
                    Input = Conceptos.Item("PGR1").Total
                Else
                    Input = Conceptos.Item("PGR1").Total + Anuales.Item("PGR1").AcumuladoMensual
                End If

                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Input)       '*Tabla de impuestos considerando todos los acumulados
                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Input)       'Tabla Subsidios para el Empleo
                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Input)       'Tabla Credito al Salario

                '*****************proyectar meses
                If Conceptos.Item("IMP1").Capturado Then
                    Conceptos.Item("IMP1").Total = Conceptos.Item("IMP1").Cap1
                Else
                    FA113LI = TablaImpuestos113.LimiteInferior
                    FA113CF = TablaImpuestos113.CuotaFija
                    FA113Prct = TablaImpuestos113.Excedente / 100.0
                    FA113Liq = ((Input - FA113LI) * FA113Prct) + FA113CF
                    ' Example: 6000 accumulated plus 3000 now gives 9000, taxed at 900. With 600
                    ' already withheld in the month, IMP1 becomes 300.
                    Conceptos.Item("IMP1").Total = FA113Liq - Anuales.Item("IMP1").AcumuladoMensual
                End If

                If Conceptos.Item("CRED").Capturado Then
                    Conceptos.Item("CRED").Total = Conceptos.Item("CRED").Cap1
                Else
                    '*****************proyectar meses
                    FA115BCF = TablaImpuestos115.CuotaFija
                    '*/Regla 2.3.19. de la Anexo 8*/
                    '/*En el calculo del Subsidio se utilizan Dias del Periodo*/
                    Conceptos.Item("CRED").Total = (FA115BCF) - Anuales.Item("CRED").AcumuladoMensual
                End If

                ' Continuing, a cuota fija of 150 with 100 already credited leaves CRED 50, so 51
                ' = 250 and 51A = 0.
                BaseGrav = Conceptos.Item("IMP1").Total - Conceptos.Item("CRED").Total

                If BaseGrav > 0 Then
                    Conceptos.Item("51").Total = BaseGrav
                    Conceptos.Item("51A").Total = 0
                Else
                    Conceptos.Item("51").Total = 0
                    Conceptos.Item("51A").Total = BaseGrav
                End If

                ' 51A can only be zero or negative from the lines above, so a nonzero value means
                ' the credit exceeded the tax. For example, IMP1 30 against CRED 50 leaves 51 and
                ' 51A at 0 and cuts CRED to 30.
                If Conceptos.Item("51A").Total <> 0 Then
                    Conceptos.Item("51").Total = 0.0
                    Conceptos.Item("51A").Total = 0.0
                    Conceptos.Item("CRED").Total = Conceptos.Item("IMP1").Total 'Se le asigna al subsidio lo que no se pudo descontar.
                End If


                If Conceptos.Item("51").Capturado Then
                    Conceptos.Item("51").Total = Conceptos.Item("51").Cap1
                    Conceptos.Item("51A").Total = 0.0
                End If

                If Conceptos.Item("51A").Capturado Then
                    Conceptos.Item("51A").Total = Conceptos.Item("51A").Cap1
                    Conceptos.Item("51").Total = 0.0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker social security contribution 52. Workers paid at or below SalarioMinimoDf pay
    ''' nothing, and a captured Cap1 overrides the result. Otherwise five pieces are summed on
    ''' SueldoIntegrado, using rates from the latest dbPORCIMSS row. One piece applies only to the
    ''' excess over three SalarioMinimoDf. Two apply to the full integrated salary. Two have their
    ''' base capped at a multiple of SalarioMinimoDf taken from the same row. The day bases are paid
    ''' days less disability counters, and the last two also less DAUS.
    ''' </summary>
    Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim InputQ98_1 As Double
            Dim dDiasEssalud As Double
            Dim OrdDev As Double

            Dim InputQ1 As Double

            With mCONCEPTOS

                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Periodo As CLS_PERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc

                Conceptos = mCONCEPTOS
                Periodo = mPERIODO
                Trabajador = mTRABAJADOR
                Anuales = mANUALES

                Dim SalarioMinimoDf As Double
                Dim SalarioMinimoZona As Double

                SalarioMinimoDf = gPARAMS02.SalarioMinimoDf
                SalarioMinimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo)

                Dim DiasDelMes As Double
                DiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                InputQ98_1 = Anuales.Item("DAUS").AcumuladoMensual - (Anuales.Item("DIASP").AcumuladoMensual)

                InputQ98_1 -= (Anuales.Item("DIASM").AcumuladoMensual + Anuales.Item("DIAST").AcumuladoMensual)

                If dDiasEssalud >= 7 Then
                    InputQ98_1 -= 7
                Else
                    InputQ98_1 = 0
                End If

                OrdDev = .Item("DAUS").Total

                InputQ1 = InputQ98_1 + OrdDev

                InputQ1 = IIf(InputQ1 < 0, 0, InputQ1)

                ' Contributed days: DVIG, DPEND, DIASC, SEPD, DFXV, DPXP and 20's Cap1. The day
                ' bases below subtract DINCAP, DIASM and DIAST from this total, and DiasIV and
                ' InputQ109_1 also subtract DAUS.
                Dim DiasCotizados As Double = .Item("DVIG").Total _
                           + .Item("DPEND").Total _
                           + .Item("DIASC").Total _
                           + .Item("SEPD").Total _
                           + .Item("DFXV").Total _
                           + .Item("DPXP").Total _
                           + .Item("20").Cap1

                Dim InputQ98_2 As Double
                InputQ98_2 = 0

                If DiasDelMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                    InputQ98_2 = 1

                End If

                Dim Con52 As CLS_CONCEPTO = mCONCEPTOS.Item("52")

                Dim DiasSAR As Double = DiasCotizados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasPD97 As Double = DiasCotizados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasPD96 As Double = DiasCotizados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasIV As Double = DiasCotizados - OrdDev - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim InputQ109_1 As Double = DiasCotizados - OrdDev - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                If Con52.Capturado Then

                    Con52.Total = Con52.Cap1

                Else

                    ' Workers at or below SalarioMinimoDf pay no worker share, so 52 is 0 and none
                    ' of the pieces below is computed.
                    If Trabajador.SueldoDiario <= SalarioMinimoDf Then
                        .Item("52").Total = 0.0
                    Else

                        Dim dAguiDev As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        Dim c27 As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasCotizados

                        Dim dSdiIMSS As Double
                        dSdiIMSS = Trabajador.SueldoIntegrado

                        Dim RowIMSS() As DataRow
                        Dim rIMSS As DataRow

                        Dim PorcPD97 As Double
                        Dim PorcPD96 As Double
                        Dim PorcSAR As Double
                        Dim PorcIVST As Double
                        Dim PorcCVST As Double
                        Dim IVSTg As Integer
                        Dim CVSTg As Integer

                        ' Takes the most recent rate row dated no later than the period's start.
                        ' With no row, or a null column, the rate is 0 and its piece adds nothing.
                        RowIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & Periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If RowIMSS.Length > 0 Then
                            rIMSS = RowIMSS(0)

                            PorcSAR = IIf(Not IsDBNull(rIMSS("cpt")), rIMSS("cpt"), 0)
                            PorcPD97 = IIf(Not IsDBNull(rIMSS("pdt")), rIMSS("pdt"), 0)
                            PorcPD96 = IIf(Not IsDBNull(rIMSS("crpt")), rIMSS("crpt"), 0)
                            PorcIVST = IIf(Not IsDBNull(rIMSS("ivt")), rIMSS("ivt"), 0)
                            PorcCVST = IIf(Not IsDBNull(rIMSS("cvt")), rIMSS("cvt"), 0)
                            CVSTg = IIf(Not IsDBNull(rIMSS("cvst")), rIMSS("cvst"), 0)
                            IVSTg = IIf(Not IsDBNull(rIMSS("ivst")), rIMSS("ivst"), 0)
                        End If

                        Dim DiasAguinaldo As Double
                        DiasAguinaldo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + InputQ98_2 + .Item("DFXV").Total

                        Dim InputAusent As Double
                        Dim InputFaltas As Double

                        InputAusent = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                        If Periodo.Categoria = "QUINCENAL" And InputAusent >= 15 Then
                            DiasAguinaldo = DiasAguinaldo - InputQ98_2
                        End If


                        InputFaltas = .Item("DAUS").Total - InputAusent

                        DiasAguinaldo = IIf(DiasAguinaldo <= 0, 0, DiasAguinaldo)

                        InputAusent = IIf(InputAusent <= 0, 0, InputAusent)

                        InputFaltas = IIf(InputFaltas <= 0, 0, InputFaltas)

                        'AJUSTE 02 Feb 2006
                        If DiasAguinaldo < (InputAusent + InputFaltas) Then
                            InputAusent = 0.0
                        End If

                        Dim dc16 As Double

                        ' Only the excess over three SalarioMinimoDf counts. For example, SDI 600
                        ' with SalarioMinimoDf 100, a rate of 1 and 15 days gives (600 − 300) ×
                        ' 0.01 × 15 = 45. An SDI of 300 or less gives 0.
                        dc16 = (dSdiIMSS - (SalarioMinimoDf * 3)) * (PorcSAR / 100) * DiasSAR
                        If dc16 < 0 Then dc16 = 0

                        Dim dc16_1x As Double

                        dc16_1x = (dSdiIMSS * (PorcPD97 / 100) * DiasPD97)

                        Dim dc14 As Double
                        dc14 = (dSdiIMSS * (PorcPD96 / 100) * DiasPD96)

                        Dim dc13 As Double
                        ' The base is capped at IVSTg SalarioMinimoDf. For example, with IVSTg 25
                        ' and SalarioMinimoDf 100, an SDI of 3000 is capped at 2500; at 0.625
                        ' percent over 15 days that gives 2500 × 0.00625 × 15 = 234.375.
                        If Trabajador.SueldoIntegrado >= (IVSTg * SalarioMinimoDf) Then
                            dc13 = (SalarioMinimoDf * IVSTg * (PorcIVST / 100) * DiasIV)
                        Else
                            dc13 = (Trabajador.SueldoIntegrado * (PorcIVST / 100) * DiasIV)
                        End If

                        Dim dc11 As Double
                        ' Same cap rule with CVSTg; a row with no cvst value gives CVSTg 0. The
                        ' cap is then 0, the first branch is taken and this piece is 0.
                        If Trabajador.SueldoIntegrado >= (CVSTg * SalarioMinimoDf) Then
                            dc11 = (SalarioMinimoDf * CVSTg * (PorcCVST / 100) * InputQ109_1)
                        Else
                            dc11 = (Trabajador.SueldoIntegrado * (PorcCVST / 100) * InputQ109_1)
                        End If

                        If dc16 < 0 Then dc16 = 0

                        ' 52 is the sum of the five pieces, and 52A is cleared.
                        .Item("52").Total = dc16 + dc16_1x + dc14 + dc13 + dc11
                        .Item("52A").Total = 0.0

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53 mirrors the voucher perception 45 unless captured, so it must run after
    ''' p_45_ValesDespensa_FIN to see this settlement's amount.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund return 54B. A captured Cap1, Cap2 or Cap3 is taken as an amount. Otherwise it
    ''' is the 54 and 54A balances plus twice this settlement's 42, less the 54B already accumulated
    ''' this year. For example, 8000 + 7000 + 2 × 500 − 12000 = 4000. The 54A balance is read only
    ''' when a 54 balance exists; without a 54 balance the total is left unchanged.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim MaxAnual54A As Double


            With mCONCEPTOS
                MaxAnual54A = mANUALES.Item("54B").AcumuladoAnual
                Dim con54B As CLS_CONCEPTO
                con54B = .Item("54B")
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Conceptos = mCONCEPTOS

                With con54B
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (Conceptos.Item("42").Total * 2) - MaxAnual54A
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-credit deduction 56. A captured Cap1, Cap2 or Cap3 is taken as an amount. A
    ''' Tipo_mov_infonavit of 1 sets 56 to 0. Credit types 1 to 4 compute payable days first, then
    ''' price them by type: a percent of SueldoIntegrado (1 and 4), a monthly amount spread over
    ''' calendar days (2), or a multiple of SalarioMinimoDf spread over the two-month period (3).
    ''' Other credit types leave 56 unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        With mCONCEPTOS
            Dim Anuales As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mCantF As Double
            Dim DiasMes As Double
            Dim dRateINFO As Double = 0.0
            Dim ConInfo As CLS_CONCEPTO
            Dim Cantr As Double

            Try
                Periodo = mPERIODO
                Anuales = mANUALES
                Dim Trabajador As CLS_TRABAJADORc
                Trabajador = mTRABAJADOR

                DiasMes = DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month)

                ConInfo = mCONCEPTOS.Item("56")


                If ConInfo.Capturado Then   '**********

                    If ConInfo.Cap1 <> 0 Then
                        ConInfo.Total = ConInfo.Cap1

                    ElseIf ConInfo.Cap2 <> 0 Then
                        ConInfo.Total = ConInfo.Cap2

                    ElseIf ConInfo.Cap3 <> 0 Then
                        ConInfo.Total = ConInfo.Cap3
                    Else
                        ConInfo.Total = 0.0
                    End If

                Else

                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            'calculo mcantf por faltas
                            If mTRABAJADOR.InfonavitProporcional Then

                                ' Proportional credits start from DiasCalculoInfonavit plus DFXV
                                ' and subtract the worker's absence rows (kinds F, O, P, R, S) and
                                ' disability rows (I, M, T) dated from the credit start to the
                                ' period end. The result is floored at zero.
                                mCantF = mTRABAJADOR.DiasCalculoInfonavit + (.Item("DFXV").Total)

                                Dim rows() As DataRow
                                Dim stringquery As String


                                stringquery = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(mTRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                                rows = MOD_TABLAS.gdtFALTAS.Select(stringquery)
                                Dim Canti As Integer = rows.Length

                                stringquery = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(mTRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                                rows = MOD_TABLAS.gdtINCAPACIDADES.Select(stringquery)
                                Canti += rows.Length

                                mCantF = mCantF - Canti
                                If mCantF <= 0 Then mCantF = 0

                            Else

                                ' Non-proportional credits use the paid days of the period less
                                ' DAUS and DINCAP, with no floor applied.
                                mCantF = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("20").Cap1
                                mCantF = mCantF - (.Item("DAUS").Total + .Item("DINCAP").Total) 'Faltas del periodo

                            End If
                            'calculo tasa de interes

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then '2 = % de integracion/ 3 Soc > 1997
                                'Nuevos Clientes 21 octubre 2009
                                If Trabajador.FechaOtorgamiento <= New Date(1998, 1, 30) Then

                                    Dim SalarioMInimoZona As Double
                                    Dim PorcentajeCV As Double

                                    SalarioMInimoZona = MOD_FUNCIONES.GetSalarioMinimo_(Trabajador, Periodo)
                                    ' The rate is looked up by salary bracket. SDI 600 over a
                                    ' minimum of 200 is 3, which selects the row with
                                    ' Rango_inferior < 3 ≤ Rango_superior. ValorCredito 20, 25 or
                                    ' 30 then picks the column of the same name, and any other
                                    ' value is used as the rate directly. If no row matches, the
                                    ' rate stays 0.
                                    PorcentajeCV = Trabajador.SueldoIntegrado / SalarioMInimoZona

                                    Dim drrTabla() As DataRow

                                    drrTabla = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & PorcentajeCV & " AND Rango_superior >= " & PorcentajeCV)
                                    If drrTabla.Length > 0 Then
                                        If Trabajador.ValorCredito = 20 Then
                                            dRateINFO = drrTabla(0).Item("20%")
                                        ElseIf Trabajador.ValorCredito = 25 Then
                                            dRateINFO = drrTabla(0).Item("25%")
                                        ElseIf Trabajador.ValorCredito = 30 Then
                                            dRateINFO = drrTabla(0).Item("30%")
                                        Else
                                            dRateINFO = mTRABAJADOR.ValorCredito
                                        End If
                                    End If

                                Else
                                    dRateINFO = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: a rate of 20 on SDI 600 over 15 days gives 20 × 600 ×
                                ' 15 / 100 = 1800.
                                ConInfo.Total = dRateINFO * (mTRABAJADOR.SueldoIntegrado * mCantF) / 100
                                Cantr = (((mTRABAJADOR.SueldoIntegrado * DiasMes * (dRateINFO / 100))))
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then 'pesos DIARIOS
                                If DiasMes > 0 Then
                                    ' Type 2 spreads ValorCredito over the calendar days of the
                                    ' month: 600 / 30 × 15 days = 300.
                                    ConInfo.Total = ((mTRABAJADOR.ValorCredito) / DiasMes) * (mCantF)
                                    Cantr = mTRABAJADOR.ValorCredito
                                    Cantr = Cantr / 30 * DiasMes
                                Else
                                    ConInfo.Total = 0.0
                                    Cantr = 0.0
                                End If

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then  'VSM Diarios
                                Dim SaMZona As Double
                                SaMZona = gPARAMS02.SalarioMinimoDf
                                ' Type 3 spreads a two-month amount over the period's Dias_Bim:
                                ' 100 × 3 × 2 / 60 × 15 days = 150.
                                ConInfo.Total = SaMZona * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim * mCantF
                                Cantr = SaMZona * mTRABAJADOR.ValorCredito
                                Cantr = Cantr / 30 * DiasMes
                            End If

                        End If
                    Else
                        ConInfo.Total = 0.0
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
            End Try

        End With
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim FechaInicio As Date
            Dim FechaFinal As Date
            Dim DiasDeIncapacidad As Integer

            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS


                Dim Trabajador As CLS_TRABAJADORc
                Dim Periodo As CLS_PERIODO
                Dim TotalIncapactidades As Integer

                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                Periodo = mPERIODO

                DiasDeIncapacidad = 0
                TotalIncapactidades = 0

                With Conceptos

                    If .Item("DINCAP").Capturado Then

                        .Item("DINCAP").Total = .Item("DINCAP").Cap1

                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicio = Periodo.FechaCorteInicial
                                FechaFinal = Periodo.FechaCorteFinal
                            Else
                                FechaInicio = Periodo.FechaInicial
                                FechaFinal = Periodo.FechaFinal
                            End If


                            If Trabajador.FechaUltimoMov >= FechaInicio And Trabajador.FechaUltimoMov <= FechaFinal Then
                                FechaInicio = Trabajador.FechaUltimoMov
                            End If

                            Dim stringquery As String
                            Dim rows() As DataRow

                            ' This filter compares fha194 with quoted day/month/year strings,
                            ' while the other queries in this class use # literals in
                            ' month/day/year order.
                            stringquery = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"

                            rows = MOD_TABLAS.gdtFALTAS.Select(stringquery)

                            DiasDeIncapacidad = rows.Length
                            'QUITAR PARA QUE NO REGRESE FALTAS.
                            If Mid(Periodo.Categoria.Trim, 1, 1) = "S" And DiasDeIncapacidad >= 6 Then
                                DiasDeIncapacidad = 7
                            End If


                            .Item("DINCAP").Cap1 = DiasDeIncapacidad
                            .Item("DINCAP").Total = DiasDeIncapacidad

                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Working days DVIG. A nonzero Cap1 or a capture is taken as it stands. Otherwise DVIG is
    ''' DiasTrabajados less DVAC. With PagoConfianza on, a month-end period and a worker type other
    ''' than "SA", days are capped at 15 when the period has 15 or more days and more than 15 were
    ''' worked. For example, 20 days worked with DVAC 3 give 15 − 3 = 12 under the cap and 17
    ''' without it. Negative results are floored at zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim FactorVigente As Integer = 0

        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO

        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO

            With mCONCEPTOS
                'DIAS LEGALES TRABAJADOS
                If .Item("DVIG").Cap1 <> 0.0 Or .Item("DVIG").Capturado Then

                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else

                    If gPARAMS02.PagoConfianza Then
                        If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin Then '/*Confianza * No le aplica para Sociedad Coop*/

                            If Periodo.Dias >= 15 And (Trabajador.DiasTrabajados) > 15 Then 'Cambio 16 feb 2008
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = (Trabajador.DiasTrabajados - .Item("DVAC").Total)
                            End If

                        Else
                            .Item("DVIG").Total = (Trabajador.DiasTrabajados - .Item("DVAC").Total)
                        End If
                    Else
                        .Item("DVIG").Total = (Trabajador.DiasTrabajados - .Item("DVAC").Total)
                    End If

                End If

                If .Item("DVIG").Total < 0.0 Then .Item("DVIG").Total = 0.0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absences of kinds F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS and subtracts them from DVIG, floored at zero. DVIG must already be set. A second call
    ''' would subtract again, because DAUS is reassigned but DVIG is only reduced. Without an
    ''' absence table, DAUS is 0.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc
                Dim Periodo As CLS_PERIODO

                Dim dt As DataTable
                Dim Mes As Integer
                Dim Anio As Integer
                Dim NumAusentismos As Integer

                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                Periodo = mPERIODO
                ''*********** CALCULO DIAS AUSENTISMOS
                Mes = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
                Anio = CInt(Periodo.FechaCorteFinal.Year.ToString)
                If Mes <= 0 Then
                    Mes = 12
                    Anio = Anio - 1
                End If

                Dim FechaInicioAusentismos As DateTime = CDate("23/" & Mes & "/" & Anio)
                Dim FechaFinalAusentismos As DateTime = CDate("22/" & Periodo.FechaCorteFinal.Month.ToString & "/" & Periodo.FechaCorteFinal.Year.ToString)
                Dim stringquery As String
                Dim rows() As DataRow

                dt = Trabajador.GetAusentismos()

                If Not dt Is Nothing Then

                    stringquery = "(fecha_ausentismo>=#" & Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                    rows = dt.Select(stringquery)
                    NumAusentismos = rows.Length
                End If

                ''*********** FIN CALCULO

                .Item("DAUS").Total = 0.0
                .Item("DAUS").Total = NumAusentismos

                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0.0 Then .Item("DVIG").Total = 0.0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rounds net pay to whole units and books the difference in REDO. For example, PERC 10000.37 −
    ''' DEDU 1234.12 = 8766.25 becomes TOTA 8766 with REDO 0.25. REDO is then added to DEDU, so PERC
    ''' − DEDU equals the rounded TOTA. Math.Round sends exact halves to the even number, so 8766.5
    ''' becomes 8766 and 8767.5 becomes 8768. A negative REDO lowers DEDU.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim Total As Double
                Dim Redondeo As Double
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Total = Math.Round(.Item("TOTA").Total, 0)
                Redondeo = .Item("TOTA").Total - Total
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo

                .Item("TOTA").Total = Total

                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Splits the indemnity exemption over 32, 32A and 33. The ceiling is 90 SalarioMinimoDf per
    ''' year of Antiguedad, rounded to whole years. When the sum fits, every code is fully exempt.
    ''' Otherwise the ceiling is used up in order 32, then 32A, then 33. The split overwrites EX32,
    ''' EX32A, EX33 and the three Exento and Gravado values, so it must run after those totals are
    ''' final.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            Try


                Dim ING As Int32
                Dim TopeSmr As Double
                Dim TopeExento As Double
                Dim exen32 As Double
                Dim exen32A As Double
                Dim exen33 As Double

                Dim npc4 As Double

                ' Math.Round rounds halves to even, so an Antiguedad of 4.5 gives 4 years and 5.5
                ' gives 6.
                ING = Math.Round(.Antiguedad, 0)

                TopeSmr = gPARAMS02.SalarioMinimoDf

                TopeExento = TopeSmr * 90 * ING

                npc4 = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

                Dim npc4_1 As Double
                Dim npc4_2 As Double
                Dim npc4_3 As Double

                npc4_1 = mCONCEPTOS.Item("32").Total
                npc4_2 = mCONCEPTOS.Item("32A").Total
                npc4_3 = mCONCEPTOS.Item("33").Total

                'Reparto de la indemnizacion de tope de 90 SMDF por anios
                'Indemnizacion tope 90 SMDF
                exen32 = 0
                exen32A = 0
                exen33 = 0

                If npc4 > 0 Then

                    If npc4 <= TopeExento Then

                        exen32 = npc4_1
                        exen32A = npc4_2
                        exen33 = npc4_3
                    Else

                        ' Example: SalarioMinimoDf 100 and 5 years give a ceiling of 45000. Totals
                        ' of 40000, 10000 and 5000 exceed it, so 32 takes 40000 and 32A takes the
                        ' remaining 5000, which leaves 0 for 33.
                        If npc4_1 >= TopeExento Then
                            exen32 = TopeExento
                        Else

                            exen32 = npc4_1

                            If npc4_2 >= (TopeExento - exen32) Then
                                exen32A = TopeExento - exen32
                            Else
                                exen32A = npc4_2

                                If npc4_3 >= (TopeExento - (exen32 + exen32A)) Then
                                    exen33 = TopeExento - exen32 - exen32A
                                Else
                                    exen33 = npc4_3
                                End If
                            End If
                        End If
                    End If

                Else
                    exen32 = 0
                    exen32A = 0
                    exen33 = 0
                End If


                mCONCEPTOS.Item("EX32").Total = exen32
                mCONCEPTOS.Item("EX32A").Total = exen32A
                mCONCEPTOS.Item("EX33").Total = exen33


                mCONCEPTOS.Item("32").Exento = exen32
                mCONCEPTOS.Item("32A").Exento = exen32A
                mCONCEPTOS.Item("33").Exento = exen33


                mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
                mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


            Catch ex As Exception
                MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Runs the settlement in phases on one shared collection. Day counters come first. Perceptions
    ''' follow, from salary through vacation, bonus, indemnities and their exemption split, savings
    ''' funds and vouchers. Then perceptions are applied and totalled, followed by balances and
    ''' deductions, tax and social security, union, alimony, housing credit and other deductions,
    ''' provisions, and the final perception, deduction and payment totals. LiqPrestamos is passed
    ''' only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As CLS_FINIQUITO,
                                LiqPrestamos As Boolean)

        Try

            With Me
                ' Day counters go first because the perceptions and deductions below read DVIG,
                ' DPEND, DVAC, DINCAP, DAUS and the DIAS* totals as day counts.
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions start only after every counter is set, since salary-type formulas
                ' price those day totals.
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacaciones proporcionales (20A, 21)
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
                .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'prima vacacional original
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' PAGOs FINIQUITOs, AGUINALDOs PROPORCIONALes, IDENMIZACIONes
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '' Indemnizaciones
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    'Indemnizaciones
                .p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '' Indemnizaciones
                ' Comes after 32, 32A and 33 are priced, because it splits one ceiling across
                ' their totals and overwrites the Exento and Gravado that
                ' p_32A_INDEMNIZACION_20_DIAS_AÑO_ wrote.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '' 32 , 32A, 33

                .p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 44 assigns EX44 and 44A adds to it, so swapping these two calls would lose 44A's
                ' exempt amount.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' Perceptions, exempt totals and PGR1 are totalled before any deduction runs, so
                ' d_51_ISPT_ProyectaSUBSMen_FIN reads this settlement's finished PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Uses the monthly cumulative tax method, which subtracts the IMP1 and CRED
                ' already accumulated in the month.
                .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'regla 2.3.15
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Reads the day counters from the start of the sequence and SueldoIntegrado to
                ' build its contribution bases.
                .d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'sindicato d53
                .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Reads DVIG, DPEND, DIASC, SEPD, DFXV, DAUS and DINCAP, which were set by the
                ' day-counter phase.
                .d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'Otras Deducciones
                .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is totalled a second time and DEDU is totalled here, after every
                ' perception, deduction and provision has been set.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'all al final
            End With


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
