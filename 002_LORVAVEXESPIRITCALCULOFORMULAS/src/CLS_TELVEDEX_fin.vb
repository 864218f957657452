' Computes the concepts of one worker's final settlement (finiquito) run in a partial class that
' extends CLS_TELVEDEX. It covers day counters, overtime, proportional vacation pay and premium,
' proportional aguinaldo, indemnities, savings payouts, income tax, social security and
' housing-credit deductions, and the rounded net pay. Every method reads and writes CLS_CONCEPTO
' entries in one shared CLS_COLLECTION_CONCEPTOS keyed by concept code, usually setting Total,
' Exento and Gravado, adding taxable parts to the running bases PGR1, PGR2 or PGR3, and putting
' exempt parts in EX-prefixed entries. A concept marked Capturado generally takes its value from
' Cap1, Cap2 or Cap3 in a fixed precedence instead of being derived. ProcesarCalculoFiniquito
' calls inherited and local calculators in a fixed order, because later ones read totals written
' or accumulated by earlier ones. Every method catches its own exceptions and shows them in a
' message box, so a failure leaves that concept as it was.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_TELVEDEX_fin
    Inherits CLS_TELVEDEX

    Private OPERACION As String

    ''' <summary>
    ''' Pays pending days DPEND as concept 05. DPEND.Total is reset first, so it carries days only
    ''' when DPEND is captured with a nonzero Cap1; otherwise it stays 0 and 05 keeps its entry
    ''' Total. Example: Cap1 = 6 in a period whose Categoria starts with S gives 6 × 1.1666 = 6.9996
    ''' days, and at a daily wage of 300 concept 05 totals 2099.88. The whole of 05 is taxable.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' Cap1 is numeric; used as a condition it is true for any nonzero value, so a
                    ' captured zero pays nothing.
                    If .Item("DPEND").Cap1 Then
                        '05 DIAS PENDIENTES
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Only Categoria values whose first character is S scale the days; other
                        ' categories pay the captured days unchanged.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then .Item("DPEND").Total = .Item("DPEND").Total * 1.1666

                        ' 05 records the scaled days in Cap1 and pays them at SueldoDiario.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' PGR1 receives 05's Total on each call, including 05's entry value when DPEND was
                ' not captured, so a second call in the same run would add it again.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            Catch ex As Exception
                MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18 and splits them into exempt and taxable parts.
    ''' The double-rate hours in 10 and the amounts in 17 and 18 share one exempt cap, ZnMilDoble:
    ''' 17 uses what EX10 left and 18 uses what EX10 and EX17 left. 11 is paid at triple rate and is
    ''' fully taxable. Exempt parts go to EX10, EX17 and EX18 and are added to EXEN at the end;
    ''' taxable parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                Dim SueldoDiarioMinimo As Double
                Dim ZnMilDoble As Double
                Dim MesesComision As Integer

                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap doubles once 10's captured hours reach 9. Cap1 below 9 gives
                ' MesesComision 1 and 9 or more gives 2, so with a minimum wage of 200 the cap is
                ' 1000 or 2000. The factor comes from 10's Cap1 even when only 17 or 18 is
                ' captured.
                MesesComision = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    SueldoDiarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ZnMilDoble = SueldoDiarioMinimo * 5 * MesesComision

                    ' The hourly rate is the daily wage over 8 hours, paid double. Example: wage
                    ' 400 and Cap1 = 10 hours give 400 / 8 × 2 × 10 = 1000. With the 2000 cap,
                    ' half (500) is within the cap, so 500 is exempt and 500 goes to PGR1.
                    .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    ' A daily wage at or below the minimum makes the whole amount exempt and adds
                    ' nothing to PGR1.
                    If mTRABAJADOR.SueldoDiario <= SueldoDiarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum, only half the amount can be exempt, and never more
                        ' than the cap. Whatever is not exempt is added to PGR1.
                        If (.Item("10").Total / 2) <= ZnMilDoble Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = ZnMilDoble
                            .Item("PGR1").Total += (.Item("10").Total - ZnMilDoble)
                            .Item("10").Exento = ZnMilDoble
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If


                If .Item("11").Capturado Then
                    ' Triple-rate hours: wage 400 and 4 hours give 400 / 8 × 3 × 4 = 600, all of
                    ' it taxable.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    SueldoDiarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ZnMilDoble = SueldoDiarioMinimo * 5 * MesesComision

                    ' Paid at twice the full daily wage per unit of Cap1, not per hour.
                    .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    If mTRABAJADOR.SueldoDiario <= SueldoDiarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption for 17 is what remains of the shared cap after EX10.
                        ' Example: cap 2000, EX10 500 and 17 totalling 4000. Half is 2000, and
                        ' 2000 + 500 exceeds the cap, so EX17 = 1500 and 2500 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= ZnMilDoble Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = ZnMilDoble - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = ZnMilDoble - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                If .Item("18").Capturado Then
                    SueldoDiarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ZnMilDoble = SueldoDiarioMinimo * 5 * MesesComision

                    .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If mTRABAJADOR.SueldoDiario <= SueldoDiarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 can use only what remains after EX10 and EX17. With the numbers above
                        ' nothing remains, so EX18 is 0 and all of 18 is taxable.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ZnMilDoble Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = ZnMilDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = ZnMilDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If


                ' EXEN is added to, not assigned, so it accumulates with other calculators that
                ' add to EXEN in the same run.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            Catch ex As Exception
                MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Calculates proportional vacation pay 20A and vacation premium 21 up to FechaBaja. The
    ''' absence window starts on 1 January of the leaving year, or on the hire date if that is
    ''' later.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try


                Dim FechaUltimoAniversario As Date
                Dim DiasProporcionEm As Integer
                Dim DiasProporcionEnf As Integer
                Dim mTABLAAUSENTISMOS As DataTable
                Dim dRows() As DataRow
                Dim Filter As String
                Dim FechaInicioAnio As Date
                Dim ExentoPeriodo As Double
                Dim DiasVacacionesDerecho As Double
                Dim DiasVacacionesDisfrutados As Integer
                Dim Total20A As Double
                Dim PrimaVacacionalTotal As Double
                Dim NegativoGravable As Double
                Dim DiasAnio As Integer
                Dim PrestacionRenglones As Double
                Dim TotalProvision As Double
                Dim mDEDUCCION As CLS_CONCEPTO


                ' 1 January of the leaving year, built without culture-dependent text.
                FechaInicioAnio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                If mFINIQUITO.FechaIngreso >= FechaInicioAnio Then
                    FechaInicioAnio = mFINIQUITO.FechaIngreso
                End If

                With mTRABAJADOR
                    mTABLAAUSENTISMOS = .GetAusentismos
                    If Not mTABLAAUSENTISMOS Is Nothing Then

                        Filter = "(fecha_ausentismo>=#" & Format(FechaInicioAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dRows = mTABLAAUSENTISMOS.Select(Filter)
                        DiasProporcionEm = dRows.Length

                        Filter = "(fecha_ausentismo>=#" & Format(FechaInicioAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        dRows = mTABLAAUSENTISMOS.Select(Filter)
                        DiasProporcionEnf = dRows.Length

                    End If
                End With

                ' A captured 20A takes either an amount in Cap2 or a number of days in Cap1. Days
                ' are also added to DVAC and become 21's Cap1. When Cap1 and Cap2 are both
                ' nonzero, no branch matches and 20A keeps its entry Total.
                If .Item("20A").Capturado Then
                    ' Not binds more loosely than =, so this tests Cap2 nonzero and Cap1 zero.
                    If Not .Item("20A").Cap2 = 0 And .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    ElseIf Not .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total += .Item("20A").Cap1
                        .Item("21").Cap1 = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = 0
                        .Item("DVAC").Total = 0
                        .Item("21").Cap1 = 0
                    End If
                    ' The captured amount is fully taxable and is added to PGR1.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ' The premium 21 is then f_pvaca percent of 20A. Example: 20A = 3000 and
                    ' f_pvaca = 25 give 21 = 750.
                    If Not .Item("20A").Total = 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = (.Item("20A").Total * (mTRABAJADOR.f_pvaca / 100))
                    End If



                Else

                    ' A settlement keyed EXTRA after trimming skips the derived calculation and
                    ' leaves 20A and 21 as they entered; the exemption split below still runs on
                    ' 21's Total.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        '#### PROCEDE VACACIONES ####################
                        DiasVacacionesDerecho = 0
                        ' Counts days from the last anniversary of the hire date to FechaBaja,
                        ' both ends included. If fnUltimoAniversario returns a date after
                        ' FechaBaja, the anniversary one year earlier is used. Example: an
                        ' anniversary 145 days before FechaBaja gives 146 days.
                        FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)

                        DiasVacacionesDisfrutados = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                        ' A positive Dias_AntiguedadVig replaces the computed day count entirely,
                        ' and absences are still subtracted from it.
                        If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                            DiasVacacionesDisfrutados = mTRABAJADOR.Dias_AntiguedadVig
                        End If

                        ' Which absences are subtracted depends on TipoFactor. For CE, SA, SE and
                        ' CH, only the F, P, X and S count is subtracted. For every other factor,
                        ' both counts are subtracted, but only when TipoNomina is 3, 5 or 6;
                        ' otherwise nothing is subtracted.
                        If Not mTRABAJADOR.TipoFactor = "CE" And Not mTRABAJADOR.TipoFactor = "SA" And Not mTRABAJADOR.TipoFactor = "SE" And Not mTRABAJADOR.TipoFactor = "CH" Then
                            If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                DiasVacacionesDisfrutados = DiasVacacionesDisfrutados - (DiasProporcionEm + DiasProporcionEnf)
                            End If
                        Else
                            DiasVacacionesDisfrutados = DiasVacacionesDisfrutados - DiasProporcionEm
                        End If

                        ' PrestacionVacaciones is divided by 365 to get days earned per counted
                        ' day. Example: 12 and 146 counted days give 12 / 365 × 146 = 4.8 days,
                        ' and at a wage of 500 Total20A = 2400.
                        PrestacionRenglones = mTRABAJADOR.PrestacionVacaciones / 365

                        TotalProvision = DiasVacacionesDerecho
                        TotalProvision += PrestacionRenglones * DiasVacacionesDisfrutados
                        Total20A = TotalProvision * mTRABAJADOR.SueldoDiario

                        PrimaVacacionalTotal = (Total20A + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' DVAC is assigned, not added, so days added to it earlier are replaced by
                        ' the derived provision. d_51_ISPT_FIN_ later counts DVAC among its days.
                        .Item("DVAC").Total = TotalProvision

                        .Item("20A").Cap1 = TotalProvision
                        .Item("20A").Total = Total20A
                        .Item("PGR1").Total += Total20A
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' A captured 21 takes its basis from the first nonzero field. Cap1 is days
                        ' at f_pvaca percent, Cap2 is a percent applied to the provision days at
                        ' the daily wage, and Cap3 is a fixed amount. With all three zero, 21
                        ' keeps its entry Total.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            ElseIf .Item("21").Cap2 Then
                                .Item("21").Total = TotalProvision * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            ElseIf .Item("21").Cap3 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        Else
                            ' An uncaptured 21 pays f_pvaca percent of the provision days at the
                            ' daily wage, e.g. 4.8 × 500 × 25 / 100 = 600.
                            .Item("21").Cap1 = TotalProvision
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Total = TotalProvision * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        End If


                    End If


                End If

                ' The premium's exemption is capped at 15 times the minimum wage. With annual
                ' figures available, the EX21 already accumulated this year is subtracted unless
                ' the period starts the year. Example: minimum 200 gives 3000, and 1000 already
                ' exempt leaves 2000. A premium of 2500 then gets EX21 = 2000, with 500 added to
                ' PGR1.
                If .Item("21").Total > 0 Then

                    NegativoGravable = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    If Not mANUALES Is Nothing Then
                        mDEDUCCION = mANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            ExentoPeriodo = NegativoGravable
                        Else
                            ExentoPeriodo = NegativoGravable - mDEDUCCION.AcumuladoAnual
                        End If

                        ' Clamped at 0 once the year's exemption is used up.
                        If ExentoPeriodo < 0 Then ExentoPeriodo = 0

                        ' The test is strictly greater. When the premium equals the available
                        ' exemption, the else branch runs, which gives the same split and adds 0
                        ' to PGR1.
                        If ExentoPeriodo > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = ExentoPeriodo
                            .Item("PGR1").Total += .Item("21").Total - ExentoPeriodo
                            .Item("21").Exento = ExentoPeriodo
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual figures, the full 15-times-minimum cap applies to this
                        ' premium alone.
                        If .Item("21").Total > NegativoGravable Then
                            .Item("EX21").Total = NegativoGravable
                            .Item("PGR1").Total += .Item("21").Total - NegativoGravable
                            .Item("21").Exento = NegativoGravable
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Recalculates premium 21 after p_20A_VacacionesProporcion has set it. A captured 21 is
    ''' rebuilt from its fields, with Cap3 as an amount taking precedence over Cap1 days and Cap2
    ''' percent. Its exemption is capped at 15 times the minimum wage without looking at annual
    ''' accumulations. An uncaptured 21 is handed, unless the settlement key is EXTRA, to an
    ''' inherited premium routine together with the annual concepts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Try
                Dim NegativoGravable As Double

                If .Item("21").Capturado Then

                    ' All three fields zero clears both the total and the stored percent.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0
                        .Item("21").Cap2 = 0
                    ElseIf .Item("21").Cap3 Then
                        .Item("21").Total = .Item("21").Cap3
                    ElseIf .Item("21").Cap1 Then

                        ' Cap1 days are paid at the worker's f_pvaca percent, and that percent is
                        ' written back to Cap2. Example: 4 days × 500 × 25 / 100 = 500.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    ElseIf .Item("21").Cap2 Then
                        ' Cap1 is 0 here, so the percent is applied to the proportional
                        ' vacation pay 20A, as p_20A_VacacionesProporcion does.
                        .Item("21").Total = .Item("20A").Total * (.Item("21").Cap2 / 100)
                    End If

                    NegativoGravable = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15


                    ' Example: minimum 200 gives a cap of 3000, so a premium of 3600 yields EX21 =
                    ' 3000 and 600 taxable added to PGR1.
                    If .Item("21").Total > NegativoGravable Then
                        .Item("EX21").Total = NegativoGravable
                        .Item("PGR1").Total += .Item("21").Total - NegativoGravable
                        .Item("21").Exento = NegativoGravable
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If


                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            End Try
        End With

    End Function


    ''' <summary>
    ''' Computes the proportional aguinaldo 30 and its exemption. A captured 30 takes Cap1 as days
    ''' at the daily wage or Cap2 as an amount. Otherwise, except for EXTRA settlements, it is
    ''' derived from the days in the leaving year less absences. The exemption is 30 times the
    ''' minimum wage a year less the EX30 already accumulated, and the taxable part goes to PGR2
    ''' rather than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Try

                Dim DiasAguinaldo As Double
                Dim DiasLaborados As Integer
                Dim DiasPagados As Integer
                Dim DiasProporcionEm As Integer
                Dim FechaInicioAnio As Date
                Dim result As Double
                Dim DiasEx As Integer
                Dim mTABLAAUSENTISMOS As DataTable
                Dim dRows() As DataRow
                Dim Filter As String
                Dim ExentoAnual As Double

                If mCONCEPTOS.Item("30").Capturado Then
                    If Not mCONCEPTOS.Item("30").Cap1 = 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not mCONCEPTOS.Item("30").Cap2 = 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        ' The counting window starts on 1 January of the leaving year, or on the
                        ' hire date if later, and ends on FechaBaja, both ends inclusive.
                        FechaInicioAnio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        If mFINIQUITO.FechaIngreso >= FechaInicioAnio Then
                            FechaInicioAnio = mFINIQUITO.FechaIngreso
                        End If

                        With mTRABAJADOR

                            DiasEx = 0
                            mTABLAAUSENTISMOS = .GetAusentismos
                            If Not mTABLAAUSENTISMOS Is Nothing Then

                                Filter = "(fecha_ausentismo>=#" & Format(FechaInicioAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                dRows = mTABLAAUSENTISMOS.Select(Filter)
                                DiasEx = dRows.Length

                            End If

                            ' Example: a 90-day window with 5 counted absences leaves 85 days.
                            DiasLaborados = DateDiff(DateInterval.Day, FechaInicioAnio, mFINIQUITO.FechaBaja) + 1

                            ' A positive Dias_AntiguedadVig replaces the window count, and
                            ' absences are still subtracted from it.
                            If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                DiasLaborados = mTRABAJADOR.Dias_AntiguedadVig
                            End If

                            DiasLaborados = DiasLaborados - DiasEx

                            ' PrestacionAguinaldo is spread over 365 days. Continuing the example
                            ' with 15 and a wage of 400: 15 / 365 × 85 ≈ 3.493 days are stored in
                            ' Cap1, and Total ≈ 1397.26.
                            DiasAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365

                            DiasPagados = DiasLaborados
                            result = DiasAguinaldo * DiasPagados * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("30").Cap1 = (DiasAguinaldo * DiasPagados)
                            mCONCEPTOS.Item("30").Total = result

                        End With
                    End If
                End If

                ' Example: minimum 200 gives 6000. With 1000 already exempt this year, 5000 is
                ' left for this payment; the result is floored at 0 once the year's exemption is
                ' used up.
                ExentoAnual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ExentoAnual -= mANUALES.Item("EX30").AcumuladoAnual
                ExentoAnual = IIf(ExentoAnual < 0, 0, ExentoAnual)


                ' Both branches add Total minus EX30 to PGR2; when Total is within the exemption,
                ' that difference is 0.
                If mCONCEPTOS.Item("30").Total > ExentoAnual Then
                    mCONCEPTOS.Item("EX30").Total = ExentoAnual
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    mCONCEPTOS.Item("30").Exento = ExentoAnual
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                Else
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With

    End Function


    ''' <summary>
    ''' Derives indemnity 32. A captured 32 takes Cap1 as days at the daily wage, or Cap2 or Cap3 as
    ''' an amount. Otherwise the settlement's fields are tried in order: AntiguedadMonto as an
    ''' amount (Cap1 gets the equivalent days), IndemnizacionMeses at 30 days a month,
    ''' IndeminizacionDias, then AntiguedadDias. If all are zero, 32 keeps its entry values. Exento
    ''' and Gravado are set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS("32")

                ' The F05 key bypasses the captured fields. It uses the same settlement-field
                ' order with Cap3 as the daily rate instead of SueldoDiario.
                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes indemnity 32A. When captured, Cap1 and Cap2 are both amounts, Cap1 first. Otherwise
    ''' Cap1 = AntiguedadDias / 365 × Antiguedad × 365, which equals AntiguedadDias × Antiguedad: 20
    ''' days and 5 years give 100 days, and at a wage of 400 a Total of 40000.
    ''' c_EXENTOS_INDEMNIZACION_ later replaces the Exento and Gravado set here.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Try

                Dim SueldoDiarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS.Item("32A").Capturado Then
                    If Not mCONCEPTOS.Item("32A").Cap1 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf Not mCONCEPTOS.Item("32A").Cap2 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                ' 32A's whole Total is added to PGR3 on each call.
                mCONCEPTOS.Item("PGR3").Total += mCONCEPTOS.Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            Catch ex As Exception
                MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
            End Try
        End With


    End Function

    ''' <summary>
    ''' Gratification 32B comes only from captured fields, Cap1 then Cap2 as amounts; an uncaptured
    ''' 32B keeps its entry Total. Either way that Total is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If mCONCEPTOS.Item("32B").Capturado Then
                    If Not mCONCEPTOS.Item("32B").Cap1 = 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf Not mCONCEPTOS.Item("32B").Cap2 = 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with the daily rate capped at twice the minimum wage; the
    ''' local SueldoDiario holds the minimum wage, not the worker's wage. When captured, Cap1 is
    ''' days at the capped rate and Cap2 an amount. When not captured, it is paid only for an
    ''' Antiguedad of 15 or more, as PrimaAntiguedad days per year of Antiguedad. Example: minimum
    ''' 200 and wage 500 cap the rate at 400, so 12 days × 16 years × 400 = 76800.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SueldoDiario As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS("33")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        ' Captured days use the same cap: 10 days at a wage of 500 with minimum
                        ' 200 give 4000.
                        If mTRABAJADOR.SueldoDiario > SueldoDiario * 2 Then
                            .Total = .Cap1 * (SueldoDiario * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' An Antiguedad below 15 leaves an uncaptured 33 as it entered.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        If mTRABAJADOR.SueldoDiario > SueldoDiario * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = SueldoDiario * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes punctuality premium 40. When captured, the first nonzero of Cap1, Cap2 and Cap3 is
    ''' the amount. Otherwise it is a fraction of the wage for days worked, with the fraction chosen
    ''' by CategoriaFactor: C uses PremioPuntualidadCp and anything else PremioPuntualidadSp. The
    ''' premium is marked fully taxable but is not added to PGR1 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim PorSeptimoDia As Double = 1.16
            Dim mPREMIO As CLS_CONCEPTO
            Dim PorcPremio As Double
            Dim DiasLabor As Double
            Dim Total As Double
            Dim SueldoDiarioGravable As Double = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS
                mPREMIO = .Item("40")

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    PorcPremio = gPARAMS02.PremioPuntualidadCp
                Else
                    PorcPremio = gPARAMS02.PremioPuntualidadSp
                End If


                If mPREMIO.Capturado Then
                    If Not mPREMIO.Cap1 = 0 Then
                        mPREMIO.Total = mPREMIO.Cap1
                    ElseIf Not mPREMIO.Cap2 = 0 Then
                        mPREMIO.Total = mPREMIO.Cap2
                    ElseIf Not mPREMIO.Cap3 = 0 Then
                        mPREMIO.Total = mPREMIO.Cap3
                    Else
                        mPREMIO.Total = 0
                    End If
                Else
                    ' Days worked are DVIG, DPEND and DIASC less each absence and incapacity
                    ' counter listed, so all of those counters must be set before this runs.
                    DiasLabor = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DIASC").Total
                    DiasLabor = DiasLabor - .Item("DINCAP").Total
                    DiasLabor = DiasLabor - .Item("DIASF").Total
                    DiasLabor = DiasLabor - .Item("DIASJ").Total
                    DiasLabor = DiasLabor - .Item("DIASM").Total
                    DiasLabor = DiasLabor - .Item("DIAST").Total
                    DiasLabor = DiasLabor - .Item("DIASP").Total
                    DiasLabor = DiasLabor - .Item("DIASR").Total
                    DiasLabor = DiasLabor - .Item("DIASS").Total
                    DiasLabor = DiasLabor - .Item("DIASX").Total

                    ' PorcPremio multiplies directly, without dividing by 100. Example: wage 300,
                    ' 15 days and 0.1 give 450.
                    Total = mTRABAJADOR.SueldoDiario * DiasLabor
                    mPREMIO.Total = Total * PorcPremio

                    ' Any DIASF or DIASS day forfeits the whole derived premium.
                    If .Item("DIASF").Total + .Item("DIASS").Total > 0 Then
                        mPREMIO.Total = 0
                    End If
                End If

                mPREMIO.Exento = 0
                mPREMIO.Gravado = mPREMIO.Total - mPREMIO.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out fund 44 as fully exempt. When captured, the first nonzero of Cap1, Cap2 and Cap3 is
    ''' used. Otherwise Total and Exento start from balance 54 when it exists, and this run's
    ''' concept 42 is added to both. EX44 is assigned here; the uncaptured path of
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("44")

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    ' A captured payout is fully exempt, and EX44 is assigned that amount.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Concept 42 is read as computed earlier in this run. Adding it to both Total
                    ' and Exento keeps 44 fully exempt; without balance 54, the entry values
                    ' receive the addition.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for fund 44A with balance 54A, and adds
    ''' concept 42 as well. On the uncaptured path EX44 is increased, so EX44 ends as the sum of
    ''' both exempt parts. Example: balances of 10000 each and 42 = 500 give 44 = 10500, 44A = 10500
    ''' and EX44 = 21000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("44A")

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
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
    ''' Computes vouchers 45 as a fraction of wages for days worked, capped at a monthly limit
    ''' prorated by days. DiasLabor sums DVIG, DFXV, DPEND and DIASC less absences; unlike p_40, it
    ''' includes DFXV. Both the cap and the amount are rounded to whole units. The result is fully
    ''' taxable: EX49 is 0, PGR1 receives all of 45, and 49's Exento is 0 with Gravado equal to 49's
    ''' own Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                Dim PorSeptimoDia As Double = 1.16

                Dim DiasLabor As Double
                Dim SueldoDiarioGravable As Double
                Dim DiasMes As Integer

                Dim ExentoAnual As Double
                Dim dRows() As DataRow
                Dim Filter As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Importe As Double
                Dim Porc As Double
                Dim ExentoDepensa As Double
                Dim AcumuladoAnual As Double

                DiasLabor = .Item("DVIG").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total
                DiasLabor -= .Item("DINCAP").Total
                DiasLabor -= .Item("DIASF").Total
                DiasLabor -= .Item("DIASJ").Total
                DiasLabor -= .Item("DIASM").Total
                DiasLabor -= .Item("DIAST").Total
                DiasLabor -= .Item("DIASP").Total
                DiasLabor -= .Item("DIASR").Total
                DiasLabor -= .Item("DIASS").Total
                DiasLabor -= .Item("DIASX").Total

                ' Days in the calendar month of the period's start date, used to prorate the cap.
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Example: SalarioMinimoZona 200 gives 200 × 30.4 = 6080. With a 30-day month and
                ' 15 days, it prorates to 3040.
                SueldoDiarioGravable = gPARAMS02.SalarioMinimoZona
                ExentoAnual = SueldoDiarioGravable * 30.4

                ' Rounding rule: 12.6 becomes 13 while 12.5 becomes 12. The Double is converted to
                ' Decimal for Decimal.Truncate.
                If ExentoAnual - Decimal.Truncate(ExentoAnual) > 0.5 Then
                    ExentoAnual = Decimal.Truncate(ExentoAnual) + 1
                Else
                    ExentoAnual = Decimal.Truncate(ExentoAnual)
                End If


                ExentoAnual = (ExentoAnual / DiasMes) * DiasLabor

                If ExentoAnual - Decimal.Truncate(ExentoAnual) > 0.5 Then
                    ExentoAnual = Decimal.Truncate(ExentoAnual) + 1
                Else
                    ExentoAnual = Decimal.Truncate(ExentoAnual)
                End If


                ' A captured 45 takes Cap1 as it is, without the cap or rounding, and is fully
                ' taxable.
                If .Item("45").Capturado Then
                    .Item("45").Total = .Item("45").Cap1
                    ExentoDepensa = 0
                    .Item("45").Exento = ExentoDepensa
                    .Item("45").Gravado = .Item("45").Total - ExentoDepensa

                    .Item("EX49").Total = ExentoDepensa
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = ExentoDepensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Importe = 0
                    .Item("45").Total = 0

                    Porc = 0
                    ' The fraction comes from ValesDespensaSp when TipoTrabajador starts with S,
                    ' and from ValesDespensaCp otherwise.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porc = gPARAMS02.ValesDespensaSp
                    Else
                        Porc = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: wage 300, 15 days and 0.1 give 450, which is under the 3040 cap, so
                    ' 45 = 450.
                    Importe = mTRABAJADOR.SueldoDiario * DiasLabor * Porc


                    If Importe - Decimal.Truncate(Importe) > 0.5 Then
                        Importe = Decimal.Truncate(Importe) + 1
                    Else
                        Importe = Decimal.Truncate(Importe)
                    End If

                    If Importe > ExentoAnual Then Importe = ExentoAnual

                    .Item("45").Total = Importe
                    ExentoDepensa = 0
                    .Item("45").Exento = ExentoDepensa
                    .Item("45").Gravado = .Item("45").Total - ExentoDepensa

                    .Item("EX49").Total = ExentoDepensa
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = ExentoDepensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays out the savings balance 49Y. When not captured, the total is read from the balance
    ''' keyed "64", and only when that "64" balance exists. Otherwise Total keeps its entry value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With CType(mCONCEPTOS("49Y"), CLS_CONCEPTO)

                ' When captured, the first nonzero of Cap1, Cap2 and Cap3 wins, and all three zero
                ' sets 0. Exento and Gravado are not touched here.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Interest 49Z is set only when captured, using the first nonzero of Cap1, Cap2 and Cap3. When
    ''' not captured, it keeps its entry Total and the balances are not read.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With CType(mCONCEPTOS("49Z"), CLS_CONCEPTO)

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes income tax by projecting the period's taxable base to DiasProyecta days, applying
    ''' tax table 113, and scaling the tax back to the days worked. The table 115 credit is scaled
    ''' the same way. The net goes to 51 when positive, or to 51A as a zero or negative amount. At
    ''' month end the base is the month's accumulated PGR1 plus this run's PGR1 instead of a
    ''' projection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            Try

                Dim PercGrav As Double
                Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim DiasProyecta As Double
                Dim BaseGravada As Double
                Dim LimSup As Double
                Dim CuotFija As Double
                Dim PorExc As Double
                Dim PorcExcedente As Double
                Dim Impuesto As Double
                Dim AjusteSub As Double
                Dim AjusteCred As Double
                Dim DiasVig As Double
                Dim DiasVigAnt As Double
                Dim DiasTot As Double
                Dim PagMay As Double
                Dim DiasPero As Double

                Dim TablaImp113 As CLS_TABLAS_IMPUESTOS
                Dim TablaImp114 As CLS_TABLAS_IMPUESTOS
                Dim TablaImp115 As CLS_TABLAS_IMPUESTOS

                DiasProyecta = gPARAMS02.DiasProyecta
                ' This run's days are DVIG, DVAC and DPEND.
                DiasVig = mCONC.Item("DVIG").Total + mCONC.Item("DVAC").Total + mCONC.Item("DPEND").Total
                DiasVigAnt = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual

                DiasTot = DiasVig + DiasVigAnt

                If mPER.IsMesFin Then
                    BaseGravada = mANU.Item("PGR1").AcumuladoMensual + mCONC.Item("PGR1").Total
                Else
                    ' Example: PGR1 5000 over 15 days with DiasProyecta 30 projects to a base of
                    ' 10000. With DiasVig 0 the base is 0.
                    If DiasVig > 0 Then
                        BaseGravada = mCONC.Item("PGR1").Total / DiasVig * DiasProyecta
                    Else
                        BaseGravada = 0
                    End If
                End If


                ' A nonzero PGR1 capture field replaces this run's total, taking the first nonzero
                ' of Cap1, Cap2 and Cap3 without checking Capturado. The base is then
                ' re-projected, even at month end.
                If Not mCONC.Item("PGR1").Cap1 = 0 Then
                    mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap1
                    BaseGravada = mCONC.Item("PGR1").Total / DiasVig * DiasProyecta
                ElseIf Not mCONC.Item("PGR1").Cap2 = 0 Then
                    mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap2
                    BaseGravada = mCONC.Item("PGR1").Total / DiasVig * DiasProyecta
                ElseIf Not mCONC.Item("PGR1").Cap3 = 0 Then
                    mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap3
                    BaseGravada = mCONC.Item("PGR1").Total / DiasVig * DiasProyecta

                End If

                TablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravada)
                TablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravada)
                TablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravada)

                ' LimSup holds the row's LimiteInferior. Tax is the excess over it times the
                ' marginal percent, plus the fixed fee. Example: lower limit 8000, fee 500 and 10
                ' percent on a base of 10000 give 700, so for 15 of 30 days IMP1 = 350.
                LimSup = TablaImp113.LimiteInferior
                CuotFija = TablaImp113.CuotaFija

                PorcExcedente = TablaImp113.Excedente / 100

                Impuesto = (BaseGravada - LimSup) * PorcExcedente + CuotFija

                mCONC.Item("IMP1").Total = (Impuesto / DiasProyecta) * (DiasVig)

                ' IMP1 capture fields apply only when IMP1 is marked Capturado.
                If mCONC.Item("IMP1").Capturado Then
                    If Not mCONC.Item("IMP1").Cap1 = 0 Then
                        mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap1

                    ElseIf Not mCONC.Item("IMP1").Cap2 = 0 Then
                        mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap2
                    ElseIf Not mCONC.Item("IMP1").Cap3 = 0 Then
                        mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is set to 0 here, so the net is IMP1 minus CRED.
                mCONC.Item("SUBS").Total = 0

                CuotFija = TablaImp115.CuotaFija

                mCONC.Item("CRED").Total = (CuotFija / DiasProyecta) * (DiasVig)

                ' CRED capture fields apply whenever they are nonzero, without checking Capturado.
                If Not mCONC.Item("CRED").Cap1 = 0 Then
                    mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap1
                ElseIf Not mCONC.Item("CRED").Cap2 = 0 Then
                    mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap2
                ElseIf Not mCONC.Item("CRED").Cap3 = 0 Then
                    mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap3
                End If


                PagMay = mCONC.Item("IMP1").Total - (mCONC.Item("SUBS").Total + mCONC.Item("CRED").Total)


                ' A net of zero or less leaves 51 at 0 and stores the net in 51A. Example: IMP1
                ' 350 and CRED 400 give 51A = -50.
                If PagMay > 0 Then
                    mCONC.Item("51").Total = PagMay
                    mCONC.Item("51A").Total = 0
                Else
                    mCONC.Item("51").Total = 0
                    mCONC.Item("51A").Total = PagMay
                End If
                ' 51 capture fields require Capturado, while 51A capture fields apply whenever
                ' they are nonzero.
                If mCONC.Item("51").Capturado Then
                    If Not mCONC.Item("51").Cap1 = 0 Then
                        mCONC.Item("51").Total = mCONC.Item("51").Cap1
                    ElseIf Not mCONC.Item("51").Cap2 = 0 Then
                        mCONC.Item("51").Total = mCONC.Item("51").Cap2
                    ElseIf Not mCONC.Item("51").Cap3 = 0 Then
                        mCONC.Item("51").Total = mCONC.Item("51").Cap3
                    End If
                End If

                If Not mCONC.Item("51A").Cap1 = 0 Then
                    mCONC.Item("51A").Total = mCONC.Item("51A").Cap1
                ElseIf Not mCONC.Item("51A").Cap2 = 0 Then
                    mCONC.Item("51A").Total = mCONC.Item("51A").Cap2
                ElseIf Not mCONC.Item("51A").Cap3 = 0 Then
                    mCONC.Item("51A").Total = mCONC.Item("51A").Cap3
                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Computes the settlement's income tax on the month's cumulative taxable base and subtracts
    ''' what was already withheld this month. IMP1 is the table 113 tax on this run's PGR1 plus the
    ''' month's accumulated PGR1, less the month's accumulated IMP1. CRED is table 115's fixed
    ''' amount less the month's accumulated CRED. A positive net goes to 51. A negative net is not
    ''' paid: 51 and 51A are set to 0 and CRED is lowered to equal IMP1. Captured 51, 51A, IMP1 and
    ''' CRED override the results.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            Try

                Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim NumSecActual As Integer


                Dim BaseGravada As Double
                Dim LimSup As Double
                Dim CuotFija As Double
                Dim PorcExcedente As Double
                Dim Impuesto As Double
                Dim PagMay As Double

                Dim TablaImp113 As CLS_TABLAS_IMPUESTOS
                Dim TablaImp114 As CLS_TABLAS_IMPUESTOS
                Dim TablaImp115 As CLS_TABLAS_IMPUESTOS

                NumSecActual = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
                If NumSecActual <= 0 Then NumSecActual = 1

                ' A captured PGR1 replaces both this run's total and the whole base with Cap1, so
                ' the monthly accumulation is not added.
                If mCONC.Item("PGR1").Capturado Then
                    mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap1
                    BaseGravada = mCONC.Item("PGR1").Total
                Else
                    ' When not captured, the base is this run's PGR1 plus the PGR1 accumulated for
                    ' the month.
                    BaseGravada = mCONC.Item("PGR1").Total + mANU.Item("PGR1").AcumuladoMensual
                End If


                TablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravada)
                TablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravada)
                TablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravada)

                If mCONC.Item("IMP1").Capturado Then
                    mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap1
                Else
                    LimSup = TablaImp113.LimiteInferior
                    CuotFija = TablaImp113.CuotaFija

                    PorcExcedente = TablaImp113.Excedente / 100

                    ' Example: cumulative base 12000, row lower limit 10000, fee 800 and 10
                    ' percent give 1000. With 600 already withheld this month, IMP1 = 400.
                    Impuesto = (BaseGravada - LimSup) * PorcExcedente + CuotFija
                    mCONC.Item("IMP1").Total = Impuesto - mANU.Item("IMP1").AcumuladoMensual
                End If


                If mCONC.Item("CRED").Capturado Then
                    mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap1
                Else
                    CuotFija = TablaImp115.CuotaFija
                    ' CRED is likewise the table 115 amount for the cumulative base, less the
                    ' credit already given this month.
                    mCONC.Item("CRED").Total = CuotFija - mANU.Item("CRED").AcumuladoMensual
                End If

                PagMay = mCONC.Item("IMP1").Total - mCONC.Item("CRED").Total


                If PagMay > 0 Then
                    mCONC.Item("51").Total = PagMay
                    mCONC.Item("51A").Total = 0
                Else
                    mCONC.Item("51").Total = 0
                    mCONC.Item("51A").Total = PagMay
                End If


                ' When the credit exceeds the tax, CRED is cut to IMP1, so the settlement shows
                ' neither tax nor a payable credit. Example: IMP1 400 and CRED 450 give -50, then
                ' 51 = 0, 51A = 0 and CRED = 400. A net of exactly 0 leaves both at 0 without
                ' changing CRED.
                If Not mCONC.Item("51A").Total = 0 Then
                    mCONC.Item("51").Total = 0
                    mCONC.Item("51A").Total = 0
                    mCONC.Item("CRED").Total = mCONC.Item("IMP1").Total
                End If
                ' If both 51 and 51A are captured, 51A wins, because its block runs last and
                ' zeroes 51.
                If mCONC.Item("51").Capturado Then
                    mCONC.Item("51").Total = mCONC.Item("51").Cap1
                    mCONC.Item("51A").Total = 0
                End If
                If mCONC.Item("51A").Capturado Then
                    mCONC.Item("51A").Total = mCONC.Item("51A").Cap1
                    mCONC.Item("51").Total = 0
                End If

                ' IMP1 and CRED captures are applied again because the reduction above can
                ' overwrite CRED, so a captured CRED ends as its Cap1.
                If mCONC.Item("IMP1").Capturado Then
                    mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap1
                End If

                If mCONC.Item("CRED").Capturado Then
                    mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Employee social security deduction 52. It applies only to a daily wage above
    ''' SalarioMinimoDf, and the rates come from the newest dbPORCIMSS row dated on or before
    ''' the period's start date.
    ''' </summary>
    Public Function d_52_Imss_fin(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim DiasMes As Double

            Dim SueldoDiarioGravable As Double = gPARAMS02.SalarioMinimoDf
            Dim SueldoDiarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            Dim DiasPero As Double
            Dim DiasAus As Double
            Dim DiasAusAcum As Double
            Dim DiasTrab As Double
            Dim DiasSemana As Double

            Dim DiasCuotaFija As Double
            Dim DiasPrestaciones As Double
            Dim DiasGuarderias As Double
            Dim DiasInvalidez As Double
            Dim DiasCesantia As Double

            Dim IMSS_RT_EMP As Double
            Dim IMSS_PREST_EMP As Double
            Dim IMSS_GUARDERIAS As Double
            Dim IMSS_IV_EMP As Double
            Dim IMSS_CF_TRAB As Double
            Dim ExentoVeces As Integer
            Dim TopeFactor As Integer

            With mCONCEPTOS

                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                '' Dias del ausentismo acumulado
                DiasAusAcum = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
                DiasAusAcum -= mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual

                If DiasPero >= 7 Then DiasAusAcum = DiasAusAcum - 7 Else DiasAusAcum = 0

                '' Dias del ausentismo actual
                DiasAus = .Item("DAUS").Total
                DiasAus -= .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                DiasTrab = DiasAusAcum + DiasAus
                DiasTrab = IIf(DiasTrab < 0, 0, DiasTrab)

                ' Contribution days are DVIG, DPEND, DIASC, SEPD and DFXV. The fixed-fee, benefits
                ' and day-care contributions use these less DINCAP, DIASM and DIAST. The
                ' invalidity and retirement contributions also subtract DiasAus, which is this
                ' run's DAUS less those same counters.
                DiasSemana = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total

                DiasPero = 0
                If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasPero = 1

                With .Item("52")

                    DiasCuotaFija = DiasSemana - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    DiasPrestaciones = DiasSemana - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    DiasGuarderias = DiasSemana - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                    DiasInvalidez = DiasSemana - DiasAus - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    DiasCesantia = DiasSemana - DiasAus - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                    ' A captured 52 takes Cap1, even for a wage at or below SalarioMinimoDf.
                    If .Capturado Then
                        .Total = .Cap1
                    ElseIf mTRABAJADOR.SueldoDiario <= SueldoDiarioGravable Then
                        mCONCEPTOS.Item("52").Total = 0
                    Else
                        Dim SueldoDiarioIMSS As Double
                        Dim PorcProy As Double
                        Dim DiasVacProy As Double
                        Dim DiasEca As Double
                        Dim DiasIncap As Double

                        Dim CuotaExcedente As Double
                        Dim CuotaPrestaciones As Double
                        Dim CuotaGuarderias As Double
                        Dim CuotaInvalidez As Double
                        Dim CuotaCesantia As Double

                        DiasVacProy = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365

                        PorcProy = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / DiasSemana

                        ' SueldoDiarioIMSS is the integrated wage; each contribution below uses it
                        ' or its capped form.
                        SueldoDiarioIMSS = mTRABAJADOR.SueldoIntegrado

                        ' The date is formatted with the invariant culture for the filter. A
                        ' DBNull column counts as 0, and with no matching row all rates and both
                        ' factors stay 0, which makes every contribution 0. ExentoVeces and
                        ' TopeFactor are Integers, so fractional table values are rounded on
                        ' assignment.
                        Dim DiasArray() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        Dim PorcProveedor As DataRow
                        If DiasArray.Length > 0 Then
                            PorcProveedor = DiasArray(0)
                            IMSS_RT_EMP = IIf(Not IsDBNull(PorcProveedor("cpt")), PorcProveedor("cpt"), 0)
                            IMSS_PREST_EMP = IIf(Not IsDBNull(PorcProveedor("pdt")), PorcProveedor("pdt"), 0)
                            IMSS_GUARDERIAS = IIf(Not IsDBNull(PorcProveedor("crpt")), PorcProveedor("crpt"), 0)
                            IMSS_IV_EMP = IIf(Not IsDBNull(PorcProveedor("ivt")), PorcProveedor("ivt"), 0)
                            IMSS_CF_TRAB = IIf(Not IsDBNull(PorcProveedor("cvt")), PorcProveedor("cvt"), 0)

                            ExentoVeces = IIf(Not IsDBNull(PorcProveedor("cvst")), PorcProveedor("cvst"), 0)
                            TopeFactor = IIf(Not IsDBNull(PorcProveedor("ivst")), PorcProveedor("ivst"), 0)

                        End If

                        DiasEca = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + DiasPero + mCONCEPTOS.Item("DFXV").Total
                        DiasIncap = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

                        '' DIAS DE INCAPACIDAD E INCAPACIDAD DE MATERNIDAD
                        If mPERIODO.Categoria = "QUINCENAL" And DiasIncap >= 15 Then
                            DiasEca -= DiasPero
                        End If

                        DiasAus = mCONCEPTOS.Item("DAUS").Total - DiasIncap

                        DiasEca = IIf(DiasEca <= 0, 0, DiasEca)
                        DiasIncap = IIf(DiasIncap <= 0, 0, DiasIncap)
                        DiasAus = IIf(DiasAus <= 0, 0, DiasAus)

                        If DiasEca < (DiasIncap + DiasAus) Then
                            DiasIncap = 0
                        End If

                        ' The fixed-fee excess is charged only on the part of SueldoIntegrado
                        ' above three times SalarioMinimoDf, floored at 0. Example at a rate of 1
                        ' percent: integrated wage 800, minimum 200 and 15 days give (800 - 600) ×
                        ' 0.01 × 15 = 30.
                        CuotaExcedente = (SueldoDiarioIMSS - SueldoDiarioGravable * 3) * (IMSS_RT_EMP / 100) * DiasCuotaFija
                        If CuotaExcedente < 0 Then CuotaExcedente = 0

                        ' The benefits and day-care contributions apply their rates to the whole
                        ' integrated wage, with no cap.
                        CuotaPrestaciones = SueldoDiarioIMSS * (IMSS_PREST_EMP / 100) * DiasPrestaciones
                        CuotaGuarderias = SueldoDiarioIMSS * (IMSS_GUARDERIAS / 100) * DiasGuarderias

                        ' The invalidity base is capped at TopeFactor times SalarioMinimoDf, and
                        ' the retirement base at ExentoVeces times it. Example: factor 25 and
                        ' minimum 200 cap at 5000. An integrated wage of 800 stays uncapped and,
                        ' at a rate of 0.5 percent for 15 days, gives 60.
                        If mTRABAJADOR.SueldoIntegrado >= TopeFactor * SueldoDiarioGravable Then
                            CuotaInvalidez = SueldoDiarioGravable * TopeFactor * (IMSS_IV_EMP / 100) * DiasInvalidez
                        Else
                            CuotaInvalidez = mTRABAJADOR.SueldoIntegrado * (IMSS_IV_EMP / 100) * DiasInvalidez
                        End If

                        If mTRABAJADOR.SueldoIntegrado >= ExentoVeces * SueldoDiarioGravable Then
                            CuotaCesantia = SueldoDiarioGravable * ExentoVeces * (IMSS_CF_TRAB / 100) * DiasCesantia
                        Else
                            CuotaCesantia = mTRABAJADOR.SueldoIntegrado * (IMSS_CF_TRAB / 100) * DiasCesantia
                        End If

                        If CuotaExcedente < 0 Then CuotaExcedente = 0

                        ' 52A is zeroed only on this derived path; the captured and minimum-wage
                        ' paths leave it as it was.
                        mCONCEPTOS.Item("52").Total = CuotaExcedente + CuotaPrestaciones + CuotaGuarderias + CuotaInvalidez + CuotaCesantia
                        mCONCEPTOS.Item("52A").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 53 is Cap1 when captured, and otherwise the same amount as vouchers 45, so
    ''' p_45_ValesDespensa_FIN must have set 45 first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Refunds the savings fund as 54B: balance 54, plus balance 54A, plus twice this run's concept
    ''' 42, less what 54B already paid this year. Example: 10000 + 10000 + 2 × 500 - 3000 = 18000.
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 is used. The annual figure is read
    ''' before anything is written, so a failure there changes nothing.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim AcumuladoAnualPagAntes As Double
        Try

            AcumuladoAnualPagAntes = mANUALES.Item("54B").AcumuladoAnual
            With CType(mCONCEPTOS("54B"), CLS_CONCEPTO)

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The "54" balance must exist. A missing "54A" balance counts as 0.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - AcumuladoAnualPagAntes
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function




    ''' <summary>
    ''' Computes housing-credit deduction 56. When captured, the first nonzero capture field is the
    ''' amount. Otherwise a Tipo_mov_infonavit of 1 gives 0, credit types 1 to 4 are prorated by
    ''' days, and any other type keeps its entry Total. The innermost With is concept 56, so the
    ''' bare .Total assignments target it.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mTRABAJADOR
            With mPERIODO
                Try

                    Dim DiasMes As Double
                    Dim DiasLab As Double
                    Dim NumEmb As Double
                    Dim Porcentaje As Double = 0
                    Dim DiasIncapacidad As Integer

                    ' Calendar days in the month of the period's start date; credit type 2
                    ' prorates by them.
                    DiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    With mCONCEPTOS("56")
                        If .Capturado Then
                            If Not .Cap1 = 0 Then
                                .Total = .Cap1
                            Else
                                If Not .Cap2 = 0 Then
                                    .Total = .Cap2
                                Else
                                    If Not .Cap3 = 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If


                        ElseIf Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.InfonavitProporcional Then
                                    ' Proportional mode counts DiasCalculoInfonavit plus DFXV,
                                    ' less absence rows of types F, O, P, R and S and incapacity
                                    ' rows of types I, M and T for this worker, dated from
                                    ' FechaIniciaCredito to the period end. Each row counts as one
                                    ' day, and the result is floored at 0.
                                    DiasLab = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                    Dim dRows() As DataRow
                                    Dim Filter As String

                                    Filter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    dRows = gdtFALTAS.Select(Filter)
                                    DiasIncapacidad = dRows.Length
                                    Filter = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    dRows = gdtINCAPACIDADES.Select(Filter)
                                    DiasIncapacidad = DiasIncapacidad + dRows.Length
                                    DiasLab -= DiasIncapacidad
                                    If DiasLab <= 0 Then DiasLab = 0

                                Else
                                    ' Otherwise the days are this run's DVIG, DIASC, DPEND, SEPD
                                    ' and DFXV, less DAUS.
                                    DiasLab = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
                                    DiasLab -= mCONCEPTOS.Item("DAUS").Total

                                End If

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    Dim CantAntes As Double
                                    Dim BimFactor As Double
                                    Dim DiasSBSM As Double
                                    Dim dRow1() As DataRow

                                    ' Older credits look up the percent in gdtDESCUENTOsINFONAVIT,
                                    ' using the integrated wage expressed in minimum wages (600 /
                                    ' 200 = 3) and the row where Rango_inferior < value <=
                                    ' Rango_superior. ValorCredito 20, 25 or 30 picks the matching
                                    ' column, and any other value is used as the percent itself.
                                    ' With no matching row, Porcentaje stays 0 and the deduction
                                    ' is 0. Later credits use ValorCredito directly.
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                        DiasSBSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        CantAntes = mTRABAJADOR.SueldoIntegrado / DiasSBSM


                                        dRow1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CantAntes & " AND Rango_superior >= " & CantAntes)
                                        If dRow1.Length > 0 Then
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                Porcentaje = dRow1(0)("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                Porcentaje = dRow1(0)("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                Porcentaje = dRow1(0)("30%")
                                            Else
                                                Porcentaje = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        Porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                    ' Example: 20 percent, integrated wage 600 and 15 days give 20
                                    ' × 600 × 15 / 100 = 1800.
                                    .Total = (Porcentaje * (mTRABAJADOR.SueldoIntegrado * DiasLab)) / 100
                                    NumEmb = mTRABAJADOR.SueldoIntegrado * DiasMes * (Porcentaje / 100)
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Type 2 prorates the monthly ValorCredito by calendar days:
                                    ' 3100 over a 31-day month for 15 days gives 1500.
                                    If DiasMes > 0 Then
                                        .Total = (mTRABAJADOR.ValorCredito / DiasMes) * DiasLab
                                        NumEmb = mTRABAJADOR.ValorCredito
                                        NumEmb = NumEmb / 30
                                        NumEmb = NumEmb * DiasMes
                                    Else
                                        .Total = 0
                                        NumEmb = 0
                                    End If

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    Dim SueldoDiario As Double = gPARAMS02.SalarioMinimoDf

                                    ' Type 3 takes SalarioMinimoDf × ValorCredito × 2, spreads it
                                    ' over the period's Dias_Bim days and multiplies by days
                                    ' worked. Example: 200 × 10 × 2 / 60 × 15 = 1000.
                                    .Total = (SueldoDiario * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim * DiasLab
                                    NumEmb = SueldoDiario * mTRABAJADOR.ValorCredito
                                    NumEmb = NumEmb / 30
                                    NumEmb = NumEmb * DiasMes

                                End If
                            End If
                        Else
                            .Total = 0
                        End If


                    End With

                Catch ex As Exception
                    MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
                End Try
            End With
        End With
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try

                Dim FechaCorteFin As Date
                Dim FechaCorteIni As Date
                Dim DiasInCap As Integer
                Dim DiasInCapTot As Integer
                Dim dRows() As DataRow
                Dim Filter As String


                DiasInCap = 0
                DiasInCapTot = 0

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaCorteIni = mPERIODO.FechaCorteInicial
                        FechaCorteFin = mPERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = mPERIODO.FechaInicial
                        FechaCorteFin = mPERIODO.FechaFinal

                    End If

                    ' A last movement inside the window moves its start to that date, so days
                    ' before it are not counted.
                    If mTRABAJADOR.FechaUltimoMov >= FechaCorteIni And mTRABAJADOR.FechaUltimoMov <= FechaCorteFin Then FechaCorteIni = mTRABAJADOR.FechaUltimoMov
                    Filter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='I')"
                    dRows = gdtFALTAS.Select(Filter)
                    DiasInCap = dRows.Length
                    ' In periods whose Categoria starts with S, 6 or more days become 7.
                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And DiasInCap >= 6 Then DiasInCap = 7
                    .Item("DINCAP").Cap1 = DiasInCap
                    .Item("DINCAP").Total = DiasInCap

                End If

            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets days worked DVIG from DiasTrabajados less vacation days DVAC, so DVAC must be computed
    ''' first. With PagoConfianza, at month end and for a TipoTrabajador other than SA, a period of
    ''' 15 or more days with more than 15 days worked pays 15 less DVAC. Example: 16 days worked in
    ''' a 16-day period with 3 vacation days gives 12. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasAPagar As Integer = 0

        With mTRABAJADOR
            Try
                With mPERIODO

                    ' Not binds more loosely than =, so a nonzero Cap1 is enough even when
                    ' Capturado is false.
                    If Not mCONCEPTOS("DVIG").Cap1 = 0 Or mCONCEPTOS("DVIG").Capturado Then
                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS("DVIG").Cap1
                    ElseIf gPARAMS02.PagoConfianza Then
                        If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                mCONCEPTOS.Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                            Else
                                mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                            End If
                        Else
                            mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                    End If

                    If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Counts absence rows DAUS of types F, I, O, P, R, S and PE from FechaCorteInicial to
    ''' FechaCorteFinal, one row per day, and subtracts them from DVIG, floored at 0. DVIG must be
    ''' set before this runs, and a second call would subtract again. A Nothing absence table gives
    ''' 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim mes As Integer
                    Dim año As Integer
                    Dim ultimodia As Date
                    Dim primerdia As Date
                    Dim TotalDiasAcumulados As Integer
                    Dim mTABLAAUSENTISMOS As DataTable
                    Dim dRow() As DataRow
                    Dim Filter As String

                    With mPERIODO

                        mes = CInt(.FechaCorteFinal.Month.ToString) - 1

                        año = CInt(.FechaCorteFinal.Year.ToString)
                        If mes <= 0 Then
                            mes = 12
                            año = año - 1
                        End If
                        ultimodia = "23" & "/" & mes & "/" & año
                        primerdia = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        mTABLAAUSENTISMOS = mTRABAJADOR.GetAusentismos

                        If Not mTABLAAUSENTISMOS Is Nothing Then
                            Filter = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            dRow = mTABLAAUSENTISMOS.Select(Filter)

                            TotalDiasAcumulados = dRow.Length
                        End If

                    End With

                    .Item("DAUS").Total = 0
                    ' DAUS is assigned, not added, so it holds only this count.
                    .Item("DAUS").Total = TotalDiasAcumulados

                    .Item("DVIG").Total -= .Item("DAUS").Total

                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                Catch ex As Exception
                    MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Rounds net pay TOTA to whole units and books the cents in REDO, adding REDO to DEDU so that
    ''' PERC minus DEDU equals the rounded TOTA. Math.Round sends a half to the even neighbour.
    ''' Example: PERC 10000.37 and DEDU 2000 give TOTA 8000, REDO 0.37 and DEDU 2000.37. A net of
    ''' 8000.62 gives 8001, REDO -0.38 and DEDU 1999.62.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim RedondeoCont As Double
                Dim RedondeoNom As Double
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                RedondeoNom = Math.Round(.Item("TOTA").Total, 0)
                RedondeoCont = .Item("TOTA").Total - RedondeoNom
                RedondeoCont = Math.Round(RedondeoCont, 2)
                .Item("REDO").Total = RedondeoCont
                .Item("TOTA").Total = RedondeoNom
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits the exemption for indemnities 32, 32A and 33 from one pool of 90 times
    ''' SalarioMinimoDf per year of Antiguedad, filling 32 first, then 32A, then 33. If their sum
    ''' fits the pool, all three are fully exempt. The results go to EX32, EX32A and EX33 and to
    ''' each concept's Exento and Gravado; PGR totals are not changed here.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim MontoEx As Double
            Dim Aplicado As Double
            Dim Aplicado1 As Double
            Dim Aplicado2 As Double
            Dim DispEx As Double
            Dim ExentoAg As Double
            Dim ExentoAg1 As Double
            Dim ExentoAg2 As Double
            Dim Antig As Integer
            Dim SueldoDiario As Double

            ' Antiguedad is rounded to whole years with Math.Round, so 4.5 gives 4 and 5.5 gives
            ' 6.
            Antig = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            SueldoDiario = gPARAMS02.SalarioMinimoDf
            MontoEx = SueldoDiario * 90 * Antig

            Aplicado1 = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Aplicado2 = mCONCEPTOS.Item("32").Total
            Aplicado = mCONCEPTOS.Item("32A").Total
            ExentoAg = mCONCEPTOS.Item("33").Total


            ExentoAg1 = 0
            ExentoAg2 = 0
            DispEx = 0

            ' Example: minimum 200 and 5 years give 90000. With 32 = 60000, 32A = 20000 and 33 =
            ' 30000, the sum of 110000 exceeds it. 32 is fully exempt, 32A takes 20000 of the
            ' remaining 30000, and 33 gets the last 10000, leaving 20000 of 33 taxable.
            If Aplicado1 > 0 Then
                If Aplicado1 <= MontoEx Then

                    ExentoAg1 = Aplicado2

                    ExentoAg2 = Aplicado

                    DispEx = ExentoAg

                Else
                    ' If 32 alone reaches the pool, 32A and 33 get no exemption.
                    If Aplicado2 >= MontoEx Then
                        ExentoAg1 = MontoEx
                    Else
                        ExentoAg1 = Aplicado2
                        If Aplicado >= MontoEx - ExentoAg1 Then
                            ExentoAg2 = MontoEx - ExentoAg1
                        Else
                            ExentoAg2 = Aplicado

                            If ExentoAg >= MontoEx - ExentoAg1 - ExentoAg2 Then
                                DispEx = MontoEx - ExentoAg1 - ExentoAg2
                            Else
                                DispEx = ExentoAg
                            End If
                        End If
                    End If
                End If
            Else
                ExentoAg1 = 0
                ExentoAg2 = 0
                DispEx = 0
            End If

            ' These assignments replace the Exento values set by earlier calculators, and Gravado
            ' becomes Total less the new exempt part.
            mCONCEPTOS.Item("EX32").Total = ExentoAg1
            mCONCEPTOS.Item("EX32A").Total = ExentoAg2
            mCONCEPTOS.Item("EX33").Total = DispEx

            mCONCEPTOS.Item("32").Exento = ExentoAg1
            mCONCEPTOS.Item("32A").Exento = ExentoAg2
            mCONCEPTOS.Item("33").Exento = DispEx

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a whole settlement calculation over the shared concept collection in dependency order:
    ''' day counters, perceptions, aggregate totals, balances and deductions, tax and contributions,
    ''' provisions, and final totals. Moving a call can change results, since many calculators read
    ''' totals written earlier or add to running totals such as PGR1 and EXEN.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mFINIQUITO As CLS_FINIQUITO,
                                                          ByVal LiqPrestamos As Boolean)
        Try

            With Me
                ' Day counters come first because the perception calculators read DVIG, DPEND,
                ' DIASC and the absence counters.
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '***************************************************
                '            Fin Obligatorios
                '<<<<<<<<<<<<<<<-------------------------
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

                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The overtime split adds its exempt parts to EXEN and its taxable parts to PGR1,
                ' so it must run once and before the aggregate totals.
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


                '************************************************
                '            DESPUES DE PAGOS DOBLES
                '<<<<<<<<<<<<<<<-------------------------
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' p_20A_VacacionesProporcion runs before p_21_PRIMA_VACACIONAL_FIN_ because the
                ' latter reads 20A's Total when 21's Cap2 holds a percent.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)

                .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The indemnity exemption split must follow 32, 32A and 33, whose totals it reads
                ' and whose Exento and Gravado it overwrites.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 44 runs before 44A because 44 assigns EX44 and 44A adds to it.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' Vouchers 45 must follow the day counters it sums.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Tax runs after the taxable base PGR1 has been filled by the perception
                ' calculators and the aggregate steps above.
                .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With


        Catch ex As Exception
            ' Exceptions thrown inside the calculators' own Try blocks are reported there and the
            ' sequence continues; only an exception that escapes a call reaches this handler and
            ' stops the remaining calls.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
