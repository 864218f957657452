' Works out a worker's final settlement. Each concept code in the concepts collection is read and
' written through its Capturado flag, its Cap1, Cap2 and Cap3 inputs and its Total, Exento and
' Gravado results. A captured concept mostly uses the entered figures, and an uncaptured one is
' derived from the worker, the settlement record, balances, absence tables and global parameters.
' Income concepts split their amounts into exempt and taxable parts against limits scaled from UMA
' or the minimum wage. Several also add their taxable share to the shared PGR1 item or fill EX*
' items that later steps read. ProcesarCalculoFiniquito fixes the call order, because the day
' counters, exemptions and totals depend on values set by earlier calls. Each method reports
' through the collection, not a return value.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.PROVISIONES

Partial Public Class CLS_CRYSTAL_SYTEFEN_fin
    Inherits CLS_CRYSTAL_SYTEFEN

    Private OPERACION As String

    Public Sub New()

    End Sub

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Settles overtime. Item 10 holds double-rate hours, 11 triple-rate hours, and 17 and 18
    ''' per-day double pay. Items 17 and 18 draw on the exempt ceiling that item 10 has already
    ''' used.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS
                        ' Zeroing 10, 11 and EX10 first means an uncaptured or ambiguous entry
                        ' ends at 0. It also makes the later reads of EX10 by 17 and 18 see only
                        ' this run's value.
                        .Item("10").Total = 0
                        .Item("11").Total = 0
                        .Item("EX10").Total = 0

                        ' Item 10's Cap1 decides the multiplier for all three ceilings. Below 9
                        ' hours the ceiling is 5 UMAS, and at 9 or more it is 10.
                        Dim ExA As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                        If .Item("10").Capturado Then
                            ' Hours in Cap1 with Cap2 empty are priced. An amount in Cap2 with
                            ' Cap1 empty is taken as it is. When both are set or both are zero,
                            ' neither branch runs and Total stays at the 0 set above.
                            If Not .Item("10").Cap1 = 0 And .Item("10").Cap2 = 0 Then
                                ' The daily wage over 8 gives the hourly rate, doubled per hour. A
                                ' wage of 400 and 6 hours gives 400/8*2*6 = 600.
                                .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                            End If
                            If .Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0 Then
                                .Item("10").Total = .Item("10").Cap2
                            End If

                            ' Exento_UMA picks the daily unit that the ceiling is built from.
                            Dim UMAS As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim LimiteExento As Double = UMAS * 5 * ExA

                            ' A worker earning at or below the minimum wage gets the whole amount
                            ' as exempt.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX10").Total = .Item("10").Total
                                .Item("10").Exento = .Item("10").Total
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' Otherwise half the pay is exempt up to the ceiling, and the
                                ' other half goes to PGR1. With a ceiling of 500, 600 of pay gives
                                ' 300 exempt and 300 taxable. With 1200 of pay, half is 600 > 500,
                                ' so 500 is exempt and 700 is added to PGR1.
                                If .Item("10").Total / 2 <= LimiteExento Then
                                    .Item("EX10").Total = .Item("10").Total / 2
                                    .Item("PGR1").Total += .Item("10").Total / 2
                                    .Item("10").Exento = .Item("10").Total / 2
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Else
                                    .Item("EX10").Total = LimiteExento
                                    .Item("PGR1").Total += (.Item("10").Total - LimiteExento)
                                    .Item("10").Exento = LimiteExento
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                End If
                            End If
                        End If

                        ' Triple-rate hours are priced at the hourly wage times 3 and are fully
                        ' taxable.
                        If .Item("11").Capturado Then
                            .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1

                            .Item("PGR1").Total += .Item("11").Total
                            ' Exento is forced to 0, so all of Total flows to Gravado as well as
                            ' to PGR1.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                        ' Item 17's Total is not reset above. If both Cap1 and Cap2 are set,
                        ' neither pricing branch runs and the previous Total is split.
                        If .Item("17").Capturado Then
                            If Not .Item("17").Cap1 = 0 And .Item("17").Cap2 = 0 Then
                                ' Cap1 counts days, priced at twice the daily wage. Four days at
                                ' 400 give 3200.
                                .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                            End If
                            If .Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0 Then
                                .Item("17").Total = .Item("17").Cap2
                            End If

                            Dim UMAS As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim LimiteExento As Double = UMAS * 5 * ExA

                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX17").Total = .Item("17").Total
                                .Item("17").Exento = .Item("17").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' Item 17 shares the ceiling with item 10's exempt part. With a
                                ' ceiling of 500, EX10 of 300 and 800 of pay, 400 + 300 > 500, so
                                ' only 500 - 300 = 200 is exempt.
                                If .Item("17").Total / 2 + .Item("EX10").Total <= LimiteExento Then
                                    .Item("EX17").Total = .Item("17").Total / 2
                                    .Item("17").Exento = .Item("17").Total / 2
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Else
                                    .Item("EX17").Total = LimiteExento - .Item("EX10").Total
                                    .Item("17").Exento = LimiteExento - .Item("EX10").Total
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                End If
                            End If
                        End If

                        If .Item("18").Capturado Then
                            If Not .Item("18").Cap1 = 0 And .Item("18").Cap2 = 0 Then
                                .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                            End If
                            If .Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0 Then
                                .Item("18").Total = .Item("18").Cap2
                            End If

                            Dim UMAS As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim LimiteExento As Double = UMAS * 5 * ExA

                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX18").Total = .Item("18").Total
                                .Item("18").Exento = .Item("18").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' Item 18 competes for the same ceiling after both EX10 and EX17.
                                ' Its exempt part is whatever of the ceiling those two left.
                                If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimiteExento Then
                                    .Item("EX18").Total = .Item("18").Total / 2
                                    .Item("PGR1").Total += (.Item("18").Total / 2)
                                    .Item("18").Exento = (.Item("18").Total / 2)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Else
                                    .Item("EX18").Total = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                                    ' The taxable share added to PGR1 is Total less the exempt
                                    ' amount just stored in EX18.
                                    .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                    .Item("18").Exento = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                End If
                            End If
                        End If

                    End With

                End With
            End With


        Catch ex As Exception
            ' Any exception is shown and swallowed. Items written before the failure keep their
            ' new values and the caller goes on to the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium. Cap2 or Cap1 is taken as a count of Sundays, each paid at the daily wage
    ''' times the PrimaDominical rate. Each Sunday is exempt up to one UMA or minimum-wage unit.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The premium is worked out when any Sunday count is entered or the item
                        ' is flagged captured. Otherwise nothing on item 19 is touched.
                        If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                            ' A Cap2 count takes precedence and skips the exclusion lists below,
                            ' which apply only to a Cap1 count.
                            If Not .Item("19").Cap2 = 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim UMAS As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The exemption is one unit per Sunday. With a rate of 0.25, a
                                ' wage of 1000 and 2 Sundays, Total is 500. A unit of 100 gives a
                                ' ceiling of 200, so 200 is exempt and 300 is added to PGR1.
                                If .Item("19").Total > UMAS * .Item("19").Cap2 Then
                                    .Item("EX19").Total = UMAS * .Item("19").Cap2
                                    .Item("PGR1").Total += .Item("19").Total - UMAS * .Item("19").Cap2
                                    .Item("19").Exento = UMAS * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            ElseIf Not .Item("19").Cap1 = 0 Then
                                ' Only a whole entry of the list excludes the worker; a blank
                                ' code excludes no one.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    ' Clearing Capturado and jumping to Termine skips the pricing,
                                    ' so item 19 keeps whatever Total, Exento and Gravado it held
                                    ' before.
                                    .Item("19").Capturado = False
                                    GoTo Termine
                                End If
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    GoTo Termine
                                End If
                                If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    GoTo Termine
                                End If
                                ' A worker whose rest day falls on Sunday is not paid the premium,
                                ' by the same exit.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    GoTo Termine
                                End If

                                ' It is the same pricing as the Cap2 branch, reached only after
                                ' every exclusion check has passed.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim UMAS As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > UMAS * .Item("19").Cap1 Then
                                    .Item("EX19").Total = UMAS * .Item("19").Cap1
                                    .Item("PGR1").Total += (.Item("19").Total - UMAS * .Item("19").Cap1)
                                    .Item("19").Exento = UMAS * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If

                    End With
                End With
            End With
' Termine sits after all the With blocks but inside Try, so the GoTo jumps leave the three With
' scopes in one step.
Termine:
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay in concept 20A. It also records the vacation days in DVAC and may
    ''' seed concept 21, so that the vacation premium step prices those same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured entry prices Cap1 days at the daily wage, or takes Cap2 as the
                    ' amount when Cap1 is zero. It is fully taxable.
                    If .Item("20A").Capturado Then
                        If Not .Item("20A").Cap1 = 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else
                        ' Every leave type except F09 accrues days since the last work
                        ' anniversary.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' Concept 21 is cleared here so the seeding step at the end of the
                            ' method can fill it from this calculation.
                            mCONCEPTOS("21").Cap1 = 0
                            mCONCEPTOS("21").Capturado = False

                            Dim mDiasDevengados As Double = 0
                            Dim mAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' If the leave date falls before the anniversary returned for the hire
                            ' date, the span starts one year earlier. This keeps the accrual
                            ' window ending at the leave date.
                            If mFINIQUITO.FechaBaja < mAniversario Then
                                mAniversario = DateAdd(DateInterval.Year, -1, mAniversario)
                            End If
                            ' The day count is inclusive of both ends, hence + 1. An anniversary
                            ' on March 1 and a leave date on March 10 give 10 days.
                            Dim DiasDevengados As Integer = DateDiff(DateInterval.Day, mAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                            Dim mDiasVacaDevenga As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            Dim mDiasVacaciones As Double = mDiasDevengados
                            ' The annual vacation entitlement spread over 365 days, times the days
                            ' accrued. An entitlement of 12 days and 73 accrued days give
                            ' 12/365*73 = 2.4 days.
                            mDiasVacaciones += mDiasVacaDevenga * DiasDevengados

                            Dim mPV As Double = mDiasVacaciones * mTRABAJADOR.SueldoDiario
                            ' mVS adds the incoming 20A Total to the new pay and applies the
                            ' vacation premium percentage.
                            Dim mVS As Double = (mPV + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                            ' Cap1 keeps the fractional day count. Later steps copy it into DVAC
                            ' and into concept 21.
                            .Item("20A").Cap1 = mDiasVacaciones
                            .Item("20A").Total = mPV
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mCONCEPTOS("21").Cap1 = 0
                            mCONCEPTOS("21").Capturado = False

                            Dim wAños As Integer
                            ' Years of service are whole 365-day blocks of the inclusive span,
                            ' with a floor of 1. Fewer than 365 days still counts as year 1.
                            wAños = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            wAños = wAños \ 365
                            wAños = Convert.ToInt32(Decimal.Truncate(wAños))
                            wAños = IIf(wAños <= 0, 1, wAños)
                            Dim mDiasVacaciones As Double = 0
                            ' The row of differentiated factors for the company and that service
                            ' year supplies the vacation days. A null VACACIONES_DIF counts as 0
                            ' days.
                            Dim mDatos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", wAños)
                            If Not mDatos Is Nothing Then
                                ' Only the first row returned is read.
                                Dim R As DataRow = mDatos.Rows(0)
                                mDiasVacaciones = IIf(Not IsDBNull(R.Item("VACACIONES_DIF")), R.Item("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = mDiasVacaciones
                            .Item("20A").Total = mDiasVacaciones * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If
                    End If

                    ' DVAC receives the vacation days on every path, captured or not, for the day
                    ' counters and the voucher steps that read it.
                    mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 is seeded only when it carries neither a Cap3 nor a capture flag,
                    ' and has no Cap1 either. Marking it captured sends p_21_PRIMA_VACACIONAL_FIN_
                    ' down its captured branch with these days.
                    If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then

                        If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                            mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS("21").Capturado = True
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    'Liquidacion del saldo de vacaciones del trabajdor
    'Solo si esta contemplado en la pre-finiquitacion
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' The pay is the vacation balance in days times the daily wage, and is fully taxable.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mFINIQUITO
                        With mCONCEPTOS

                            Dim DR As DataRow()
                            Dim SALDO As Integer = 0
                            Dim PRESTACION As Integer = 0
                            Dim DURACION As Integer = 0

                            ' A captured entry uses Cap1 as the balance. Because PRESTACION and
                            ' DURACION stay 0 on that path, the assignments below reset Cap2 and
                            ' Cap3 to 0.
                            If .Item("20B").Capturado Then
                                ' SALDO is an Integer, so a fractional captured Cap1 is rounded to
                                ' whole days.
                                SALDO = .Item("20B").Cap1
                            Else
                                If mFINIQUITO.PagaVac = "SI" Then

                                    ' The worker key has any single quote doubled so it stays a
                                    ' valid string literal in the DataTable filter. Only the first
                                    ' matching row is used.
                                    DR = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                    If DR.Length > 0 Then
                                        SALDO = DR(0).Item("SALDO")
                                        PRESTACION = DR(0).Item("PRESTACION")
                                        DURACION = DR(0).Item("DURACION")
                                        .Item("20B").Cap1 = SALDO
                                        .Item("20B").Cap2 = PRESTACION
                                        .Item("20B").Cap3 = DURACION
                                    End If

                                End If
                            End If
                            ' These assignments run on every path. With PagaVac not "SI" and no
                            ' capture, the balance is 0 and so is the pay.
                            .Item("20B").Cap1 = SALDO
                            .Item("20B").Cap2 = PRESTACION
                            .Item("20B").Cap3 = DURACION

                            ' A balance of 6 days at a wage of 400 gives 2400, all of it taxable.
                            .Item("20B").Total = SALDO * mTRABAJADOR.SueldoDiario
                            .Item("20B").Exento = 0
                            .Item("20B").Gravado = .Item("20B").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium is worked out. A flagged or Cap3-bearing concept 21, which
    ''' includes one seeded by p_20A_VacacionesProporcion, goes to the captured routine. Anything
    ''' else goes to the proportional routine.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            If .Item("21").Capturado Or Not .Item("21").Cap3 = 0 Then
                                ' The worker's premium factor is stored in Cap2 before the
                                ' captured routine runs, and that routine reads it from there.
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus in concept 30, followed by its exempt part. The exempt part is
    ''' limited to 30 units less what EX30 already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim inicioPeriodoAguinaldo As Date
        Dim mDiasDevengadosAguinaldo As Integer
        Dim mPrestacionesAguinaldoDiarias As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A captured entry prices Cap1 days at the daily wage, else takes Cap2 as
                        ' an amount, else gives 0.
                        If .Item("30").Capturado Then
                            If Not .Item("30").Cap1 = 0 Then
                                .Item("30").Total = mTRABAJADOR.SueldoDiario * .Item("30").Cap1
                            ElseIf Not .Item("30").Cap2 = 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        Else

                            If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                                ' The year is taken from the leave date, so the span starts on
                                ' January 1 of the year of the leave.
                                inicioPeriodoAguinaldo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                                ' A hire date on or after January 1 shortens the span so it starts
                                ' at hire.
                                If mFINIQUITO.FechaIngreso >= inicioPeriodoAguinaldo Then
                                    inicioPeriodoAguinaldo = mFINIQUITO.FechaIngreso
                                End If

                                Dim DiasFaltant As Integer = 0
                                Dim mDTAusentismos As DataTable
                                mDTAusentismos = mTRABAJADOR.GetAusentismos
                                If Not mDTAusentismos Is Nothing Then
                                    ' Days with absence types F, P, X or S inside the span are not
                                    ' earned. Dates are written as #MM/dd/yyyy# because DataTable
                                    ' filter date literals are read month first.
                                    Dim Filtro As String = "(fecha_ausentismo>=#" & Format(inicioPeriodoAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                    Dim rows() As DataRow = mDTAusentismos.Select(Filtro)
                                    DiasFaltant = rows.Length
                                End If

                                ' The inclusive span less absences. A leave date of March 31 in a
                                ' non-leap year gives 89 + 1 = 90 days, and 2 absences leave 88.
                                mDiasDevengadosAguinaldo = DateDiff(DateInterval.Day, inicioPeriodoAguinaldo, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                                mDiasDevengadosAguinaldo -= DiasFaltant
                                mPrestacionesAguinaldoDiarias = mTRABAJADOR.PrestacionAguinaldo / 365
                                Dim mDiasAguinaldo As Integer = mDiasDevengadosAguinaldo
                                ' The annual bonus days over 365, times the earned days, times the
                                ' daily wage. With 15 bonus days, 88 days and a wage of 400:
                                ' 15/365*88 = 3.616 days, which is 1446.58.
                                Dim mMontoProporcion As Double = mPrestacionesAguinaldoDiarias * mDiasAguinaldo * mTRABAJADOR.SueldoDiario


                                ' Cap1 stores the fractional bonus days, not the days worked.
                                .Item("30").Cap1 = mPrestacionesAguinaldoDiarias * mDiasAguinaldo
                                .Item("30").Total = mMontoProporcion

                            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                                ' Leave type F09 uses whole years of service, with a floor of 1,
                                ' to fetch AGUINALDO_DIF from the differentiated factors. A null
                                ' value gives 0 days.
                                Dim wAños As Integer
                                wAños = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                                wAños = wAños \ 365
                                wAños = Convert.ToInt32(Decimal.Truncate(wAños))
                                wAños = IIf(wAños <= 0, 1, wAños)
                                Dim mDiasAguinaldo As Integer = 0

                                Dim mDatos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", wAños)
                                If Not mDatos Is Nothing Then
                                    Dim R As DataRow = mDatos.Rows(0)
                                    mDiasAguinaldo = IIf(Not IsDBNull(R.Item("AGUINALDO_DIF")), R.Item("AGUINALDO_DIF"), 0)
                                End If

                                .Item("30").Cap1 = mDiasAguinaldo
                                .Item("30").Total = mDiasAguinaldo * mTRABAJADOR.SueldoDiario

                            End If

                        End If

                        ' The yearly ceiling is 30 units, less the bonus already exempted this
                        ' year, floored at 0. A unit of 100 and 1000 already exempted leave 2000,
                        ' so a bonus of 1446.58 is fully exempt, while 2500 would be split as 2000
                        ' exempt and 500 taxable.
                        Dim Exento30 As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                        Exento30 -= mANUALES("EX30").AcumuladoAnual
                        Exento30 = IIf(Exento30 < 0, 0, Exento30)
                        ' When the total equals the remaining exemption exactly, it is fully
                        ' exempt.
                        If .Item("30").Total > Exento30 And Exento30 > 0 Then
                            .Item("EX30").Total = Exento30
                            .Item("30").Exento = Exento30
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf .Item("30").Total <= Exento30 And Exento30 > 0 Then
                            .Item("EX30").Total = .Item("30").Total
                            .Item("30").Exento = .Item("30").Total
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf Exento30 = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Severance in concept 32. Cap3 serves as the daily rate for leave type F05, and the daily
    ''' wage serves for the other types.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS("32")
                ' A captured entry is priced directly only for leave types other than F05. A
                ' captured F05 falls through to the branch that uses Cap3.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Sin Cambios
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            ' A fixed amount is turned back into days for Cap1. Here 12000 at a
                            ' wage of 400 is 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                            ' Months count as 30 days each, so 3 months at a wage of 400 give 90
                            ' days and 36000.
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
                        ' Con Cambios
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            ' On this branch Cap3 stands in for the daily wage, both to turn the
                            ' amount into days and to price the other three options.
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
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority compensation in concept 32A. It takes either captured figures or a year count from
    ''' the settlement's seniority days, then prices years × (worker Antiguedad × 365) days at the
    ''' daily wage. The result is fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim UMAS As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Antiguedad As Double

                If mCONCEPTOS("32A").Capturado Then
                    ' Captured Cap1 is the year count and Cap2 the amount. Both can still be
                    ' overwritten by the recalculation below.
                    Antiguedad = mCONCEPTOS("32A").Cap1
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    Antiguedad = mFINIQUITO.AntiguedadDias
                    Antiguedad = Antiguedad / 365
                    ' A fractional part of 0.49 or more rounds the years up to the next whole
                    ' year. Otherwise the exact fraction is kept. 2005 days is 5.493 years, which
                    ' becomes 6, while 1900 days stays 5.205.
                    If (Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad))) >= 0.49 Then
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad) + 1)
                    Else
                        Antiguedad = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                ' The same recalculation runs for leave type F03 and when the worker's Antiguedad
                ' is 15 or more. It replaces Cap1 and Total, captured or not.
                If Antiguedad > 0 Then
                    If (mFINIQUITO.ClaveFiniquito = "F03") Then
                        mCONCEPTOS("32A").Cap1 = Antiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS("32A").Cap1 = Antiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If

                ' The concept is marked fully taxable here, after any recalculation.
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity. A captured Cap1 is taken as the amount. Otherwise the concept is not
    ''' touched, and no exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium in concept 33. The daily base is the wage, capped at twice the UMA or
    ''' minimum-wage unit chosen by AplicaUma.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim UMAS As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mAñosPrimaAntiguedad As Double

            If mCONCEPTOS("33").Capturado Then
                If Not mCONCEPTOS("33").Cap1 = 0 Then
                    ' Captured days in Cap1 use the capped base. With a unit of 100 the base is at
                    ' most 200, so 10 days give 2000 even for a wage of 400. Cap2 is an amount
                    ' taken as it is.
                    If mTRABAJADOR.SueldoDiario > UMAS * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (UMAS * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf Not mCONCEPTOS("33").Cap2 = 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else

                ' Uncaptured, the premium is worked out only for leave type F03. Other leave types
                ' leave concept 33 as it was.
                If (mFINIQUITO.ClaveFiniquito = "F03") Then

                    Dim ANTIG As Double = mFINIQUITO.Antiguedad
                    If (mTRABAJADOR.SueldoDiario > (UMAS * 2)) Then
                        mCONCEPTOS("33").Cap1 = ANTIG
                        ' The capped base times the settlement's PrimaAntiguedad days per year
                        ' times its seniority years. A base of 200 with 12 days and 5 years gives
                        ' 12000.
                        mCONCEPTOS("33").Total = UMAS * 2 * mFINIQUITO.PrimaAntiguedad * ANTIG
                    Else
                        mCONCEPTOS("33").Cap1 = ANTIG
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANTIG
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality bonus, taken from Cap1 when captured. Whatever Total the concept holds is added
    ''' to PGR1 as fully taxable, even when it was not captured here.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("40B").Capturado Then
                        .Item("40B").Total = .Item("40B").Cap1
                    End If

                    .Item("PGR1").Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus. Cap2 takes precedence over Cap1 as the amount.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("41A").Capturado Then
                        If Not .Item("41A").Cap2 = 0 Then
                            .Item("41A").Total = .Item("41A").Cap2
                        Else
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                        ' The captured amount is also written to 53E, so the same figure can be
                        ' deducted.
                        .Item("53E").Total = .Item("41A").Total
                    End If

                    ' The Total is added to PGR1 whether or not it was captured in this call.
                    .Item("PGR1").Total += .Item("41A").Total
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus priced as Cap1 days at the daily wage. A captured amount also replaces
    ''' concept 40B's Total and makes it fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("41C").Capturado Then
                        ' Three days at a wage of 400 give 1200, in both 41C and 40B.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the worker's savings fund as fully exempt income and starts the EX44 exempt total.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3 as the amount.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' EX44 is assigned here and only added to by
                    ' p_44A_LiquidacionFondoAhorroEmpresa. This step must run first or the
                    ' worker's part would be lost.
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Uncaptured, it takes balance 54 plus this run's concept 42 contribution. A
                    ' balance of 1000 and 42 = 50 give 1050, all exempt. Without a 54 balance, the
                    ' existing Total and Exento are kept and 42 is added to them.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The company side of the savings fund, calculated the same way from balance 54A. It adds its
    ''' exempt amount to EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food vouchers in concept 45 for the days owed, mirrored into concept 49 with an exempt part.
    ''' The exempt part is limited to one UMA or minimum-wage unit per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim UMAS As Double
        Dim DiasValeDespensaFinal As Integer
        Dim DiasXValeDespensa As Integer
        Dim ValeDespensaTotal As Double
        Dim ValeDespensaDiario As Double
        Dim ValeDespensaExento As Double
        Dim _FechaIngreso As Date
        Dim mDiasDevengos As Integer
        Dim DT As DataTable
        Dim DR() As DataRow
        Dim StrSql As String

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim PagaVales As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        PagaVales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' The base days come from DNOM when it is nonzero, and from DVIG only when
                        ' DNOM is zero. When both are zero, none of these branches runs.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            DiasXValeDespensa = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            DiasXValeDespensa = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            DiasXValeDespensa = .Item("DNOM").Total
                        End If

                        ' Seventh-day and pending days are added to the base, so 12 + 2 + 1 gives
                        ' 15 days.
                        DiasXValeDespensa = DiasXValeDespensa + .Item("SEPD").Total + .Item("DPEND").Total

                        UMAS = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ValeDespensaExento = UMAS * 30

                        ' The monthly ceiling of 30 units, scaled to the days: with a unit of 100
                        ' and 15 days the limit is 1500.
                        ValeDespensaExento = ValeDespensaExento / 30 * DiasXValeDespensa

                        ValeDespensaDiario = 0
                        .Item("45").Total = ValeDespensaDiario

                        ' A captured Cap1 is taken as the voucher amount and is fully exempt, with
                        ' no ceiling applied.
                        If .Item("45").Capturado Then
                            ValeDespensaDiario = .Item("45").Cap1
                            .Item("45").Total = ValeDespensaDiario
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ValeDespensaDiario
                            .Item("49").Exento = ValeDespensaDiario
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim mValesDespensa As Double
                            ' A worker type starting with "S" uses the ValesDespensaSp rate. Every
                            ' other type, blank included, uses ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mValesDespensa = gPARAMS02.ValesDespensaSp
                            Else
                                mValesDespensa = gPARAMS02.ValesDespensaCp
                            End If

                            ' Wage × days × rate: 400 × 15 × 0.1 = 600.
                            ValeDespensaDiario = mTRABAJADOR.SueldoDiario * DiasXValeDespensa * mValesDespensa
                            .Item("45").Total = ValeDespensaDiario

                            ' The exempt part is the lesser of the amount and the scaled ceiling,
                            ' so 600 against 1500 is fully exempt. Concept 49 carries the same
                            ' Total.
                            Dim ValeDespensaExentoReal As Double = IIf(.Item("45").Total <= ValeDespensaExento, .Item("45").Total, ValeDespensaExento)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ValeDespensaExentoReal
                            .Item("49").Exento = ValeDespensaExentoReal
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement in concept 45A. It is paid only when captured and is fully taxable, so
    ''' its whole amount is added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS

                            ' Total is zeroed first, so an uncaptured complement ends at 0 and
                            ' adds nothing to PGR1.
                            .Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()

                            Dim WDiasN As Double
                            Dim WDiasA As Double
                            Dim WDiasT As Double
                            Dim ValeDespensaExento As Double
                            Dim UMAS As Double
                            Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            ' Days for this run are worked days plus vacation, seventh-day and
                            ' pending days, less absences, plus DIASO days.
                            WDiasN = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            WDiasN -= .Item("DAUS").Total
                            WDiasN += .Item("DIASO").Total

                            ' WDiasA sums the same day counters from the monthly accumulators.
                            WDiasA = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            WDiasA -= mANUALES("DAUS").AcumuladoMensual
                            WDiasA += mANUALES("DIASO").AcumuladoMensual

                            WDiasT = WDiasN + WDiasA

                            UMAS = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap is 30 units rounded to a whole amount.
                            ValeDespensaExento = UMAS * 30
                            ValeDespensaExento = Math.Round(ValeDespensaExento, 0)


                            If .Item("45A").Capturado Then
                                If Not .Item("45A").Cap2 = 0 Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    ' Cap1 is a monthly amount prorated over 30 days. 3000 over 20
                                    ' days gives 2000, which is then held to the cap: with a unit
                                    ' of 100, 2000 stays under 3000. A Cap2 amount is taken
                                    ' without the cap.
                                    .Item("45A").Total = .Item("45A").Cap1 / 30 * WDiasN
                                    If .Item("45A").Total > ValeDespensaExento Then
                                        .Item("45A").Total = ValeDespensaExento
                                    End If
                                End If
                            End If

                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-bank payout: captured Cap1, otherwise balance 64 when one exists. If there is no
    ''' balance, Total is left unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mCONCEPTOS("49Y")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        If Not mSALDOS("64") Is Nothing Then
                            .Total = mSALDOS("64").Saldo
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-bank interest is set only from a captured Cap1.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mCONCEPTOS("49Z")
                    If .Capturado Then
                        .Total = .Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Income tax for the settlement is worked out by CalculaISRFiniquitoIncisoC in MOD_FUNCIONES.
    ''' The AplicaPagoSubs flag is passed through to it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the food vouchers. A captured Cap1 wins. Otherwise the deduction equals concept 45's
    ''' Total, with a negative value taken as 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund returned: balances 54 and 54A plus twice 42, less what 54B already returned
    ''' this year. Balances of 1000 and 1000, 42 = 50 and 200 returned give 1900. A missing 54A
    ''' balance counts as 0.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The yearly 54B accumulator is read up front. The captured branch ignores it.
            Dim ANTAHO As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS("54B")
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mSALDOS("54") Is Nothing Then
                            .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + mCONCEPTOS("42").Total * 2 - ANTAHO
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues. They are reset to 0 and then set from Cap1 when captured, or worked out only for
    ''' category "S" workers with days worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES

                        With mCONCEPTOS
                            Dim UMAS As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The reset means workers who are not in category "S", or have no DVIG
                            ' days, end with no dues.
                            .Item("58").Total = 0

                            If .Item("58").Capturado Then
                                .Item("58").Total = .Item("58").Cap1
                            Else
                                Dim PagaSindical As Double
                                If Not .Item("DVIG").Total = 0 Then
                                    ' A nonzero CuotaSindicalMonto is charged as a fixed amount
                                    ' instead of the percentage.
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    Else
                                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                            ' Otherwise 3% of the daily wage per payable day. DVIG
                                            ' 12 plus DPEND 3 less DAUS 1 gives 14 days, so a wage
                                            ' of 400 gives 400 × 0.03 × 14 = 168.
                                            PagaSindical = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * PagaSindical
                                        End If
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life-insurance union charge, limited to companies "009" and "012", category "S" and at least
    ''' one payroll day. It tops the month up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mANUALES
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS

                            If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                                    If .Item("58A").Capturado Then
                                        .Item("58A").Total = .Item("58A").Cap1
                                    Else
                                        ' Only the part still owed this month is charged. With 20
                                        ' already accumulated the charge is 49. At 69 or more,
                                        ' Total is left as it was.
                                        If mANUALES("58A").AcumuladoMensual < 69 Then
                                            .Item("58A").Total = (69 - mANUALES("58A").AcumuladoMensual)
                                        End If

                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 58A, with a monthly amount of 5. With 2 accumulated, 3 is charged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mANUALES
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS

                            If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                                    If .Item("58B").Capturado Then
                                        .Item("58B").Total = .Item("58B").Cap1
                                    Else
                                        If mANUALES("58B").AcumuladoMensual < 5 Then
                                            .Item("58B").Total = (5 - mANUALES("58B").AcumuladoMensual)
                                        End If

                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The housing insurance premium is charged only when concept 56 has a nonzero credit
    ''' deduction. It tops the two-month accumulator up to PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            If Not .Item("56").Total = 0 Then
                                If .Item("66").Capturado Then
                                    .Item("66").Total = .Item("66").Cap1
                                Else
                                    ' With a premium of 15 and 10 already charged this period, 5
                                    ' is deducted. Once the premium is reached, nothing more is
                                    ' charged.
                                    If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                    Else
                                        .Item("66").Total = 0
                                    End If
                                End If
                            Else
                                .Item("66").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONTABLILIZACION"

    ''' <summary>
    ''' Counts disability days (type I) in the period window unless Cap1 was captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer, DiasINCAP As Integer
        Dim Filtro As String
        Dim rows() As DataRow
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        DiasINCAP = 0
                        i = 0
                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            Dim FechaInicialComprobar As Date
                            Dim FechaFinalComprobar As Date
                            ' TipoCorteIncapacidades "A" uses the cut-off dates, and any other
                            ' value uses the payroll period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicialComprobar = mPERIODO.FechaCorteInicial
                                FechaFinalComprobar = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicialComprobar = mPERIODO.FechaInicial
                                FechaFinalComprobar = mPERIODO.FechaFinal
                            End If

                            ' A last movement inside the window moves its start to that date.
                            ' Disability days before the movement are then not counted.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialComprobar And mTRABAJADOR.FechaUltimoMov <= FechaFinalComprobar Then
                                FechaInicialComprobar = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim DiasINCAPAusentismos As Integer = 0
                            Dim mDTAusentismos As DataTable
                            mDTAusentismos = mTRABAJADOR.GetAusentismos
                            If Not mDTAusentismos Is Nothing Then
                                ' Dates are written month first in # delimiters, the form
                                ' DataTable filters read. The count is the number of matching
                                ' absence rows.
                                Dim Filtro2 As String = "(fecha_ausentismo>=#" & Format(FechaInicialComprobar, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinalComprobar, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                Dim rows2() As DataRow = mDTAusentismos.Select(Filtro2)
                                DiasINCAPAusentismos = rows2.Length
                            End If
                            .Item("DINCAP").Total = DiasINCAPAusentismos

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absence days. They are counted only when PagoVigencia is "NO" and Cap1 was not
    ''' captured. Otherwise DIASF keeps its previous Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mDiasFaltas As Integer = 0
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim rows() As DataRow

                                Dim FechaInicialComprobar As Date
                                Dim FechaFinalComprobar As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialComprobar = mPERIODO.FechaCorteInicial
                                    FechaFinalComprobar = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicialComprobar = mPERIODO.FechaInicial
                                    FechaFinalComprobar = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialComprobar And mTRABAJADOR.FechaUltimoMov <= FechaFinalComprobar Then
                                    FechaInicialComprobar = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The count is every gdtFALTAS row whose cve146 equals the worker
                                ' key, with single quotes doubled for the filter.
                                Filtro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                rows = gdtFALTAS.Select(Filtro)
                                mDiasFaltas = rows.Length

                                ' For payroll type "1" the count is capped at 6, so 8 recorded
                                ' absences give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                                    mDiasFaltas = 6
                                End If

                                .Item("DIASF").Cap1 = mDiasFaltas
                                .Item("DIASF").Total = mDiasFaltas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked in this settlement, net of vacation days. DVAC must already be set when this
    ''' runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDiasDevengos As Integer = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A nonzero Cap1 or a capture flag takes Cap1 as the days, even a captured
                        ' 0.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                                    ' With PagoConfianza, a non-"SA" worker in a month-end period
                                    ' of 15 or more days is paid at most 15 days. For 16 days
                                    ' worked and 3 of vacation that is 15 - 3 = 12.
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        ' Subtracting vacation can go negative, so the result is floored at 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days in the cut-off window and takes them off DVIG. It must run after DVIG
    ''' has been set.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DT As DataTable
        Dim DR() As DataRow
        Dim StrSql As String
        Dim rTotalDiasFalta As Integer

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim FI As Date
                        Dim FF As Date
                        Dim Mes As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                        Dim Ano As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                        ' January rolls back to month 12 of the previous year, so the date built
                        ' from Mes and Ano is valid.
                        If Mes <= 0 Then
                            Mes = 12
                            Ano = Ano - 1
                        End If

                        FI = New Date(Ano, Mes, 23)
                        FF = New Date(mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteFinal.Month, 22)
                        Dim mDTAusentismos As DataTable
                        mDTAusentismos = mTRABAJADOR.GetAusentismos
                        If Not mDTAusentismos Is Nothing Then
                            ' Absence types F, I, O, P, R, S and PE are counted between the
                            ' period's cut-off dates. With no absence table the count stays 0.
                            Dim Filtro As String = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            Dim rows() As DataRow = mDTAusentismos.Select(Filtro)
                            rTotalDiasFalta = rows.Length
                        End If

                        .Item("DAUS").Total = 0
                        .Item("DAUS").Total = rTotalDiasFalta
                        ' The absences come off the days worked, floored at 0. Five worked days
                        ' with 7 absences give 0.
                        .Item("DVIG").Total -= .Item("DAUS").Total
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and posts the difference as REDO inside the deductions,
    ''' so PERC - DEDU still equals the paid net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round uses banker's rounding. A net of 800.40 gives 800 with REDO 0.40,
                ' 800.60 gives 801 with REDO -0.40, and 800.50 gives 800.
                Dim mEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedondeo As Double = .Item("TOTA").Total - mEntero
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mEntero
                ' Adding REDO to DEDU keeps the totals consistent. 1000.40 - 200 rounds to 800,
                ' and DEDU becomes 200.40.
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the exempt parts of the severance concepts through EXENTOS_INDEMNIZACION_G_ in
    ''' MOD_FUNCIONES.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch Ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & Ex.Message)
        End Try
    End Function

#End Region

#Region "Subroutinas Runtime"
    ''' <summary>
    ''' Runs the whole settlement in a fixed order over the shared concept collection. Day counters
    ''' come first, then income, totals and exemptions, then tax and deductions, then provisions and
    ''' final totals. Each step reads items set by earlier ones, so reordering changes results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' The day counters go first because the income and deduction steps read DIASF, DAUS,
            ' DVAC, DVIG, DNOM and SEPD.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day counter is worked out only for weekly periods, so SEPD can stay
            ' unset for other period types.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' INCIDENCIAS DE ENTRADA
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacations run before the vacation premium because they set DVAC and may
            ' seed concept 21 for it.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Severance exemptions are worked out right after concepts 32 to 33 have their
            ' amounts.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The worker fund step must run before the company step, since it assigns EX44 and the
            ' company step adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Food vouchers come before the social-welfare step and the voucher deduction, both of
            ' which read concepts 45 and 49.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' AJUSTE ENTRADAS
            ' Total income, exempt total and PGR1 are summed once all income concepts are settled,
            ' and before the tax step that depends on them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The flag from the settlement record decides whether the subsidy is applied in the
            ' tax calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction runs only when days were worked. Concept 56 must be set
            ' before the insurance step below reads it.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Income and deductions are summed again after the deduction steps, so the electronic
            ' payroll and final figures see every change.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Each called step catches its own errors, so a failure inside one shows a message and
            ' the sequence goes on with the values already written.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
