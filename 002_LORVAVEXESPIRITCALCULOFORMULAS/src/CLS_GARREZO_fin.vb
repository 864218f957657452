' Computes a worker's termination settlement: proportional vacation and year-end bonus up to the
' termination date, indemnification and seniority amounts, savings-fund payouts, tax, employer
' provisions and net pay. All methods work on one concept collection keyed by code strings such as
' "10", "PGR1" or "EX30", setting Total, Exento, Gravado and the Cap fields, and they read global
' parameters from gPARAMS02 and global tables. ProcesarCalculoFiniquito calls them in a fixed
' order because later steps read what earlier ones wrote: DVIG must exist before DAUS subtracts
' from it, and running totals such as PGR1, EXEN and EX44 grow as each perception adds to them.
' Every method in this class catches its own exceptions and shows a message box, so a failing step
' leaves its concepts partly set and the sequence continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GARREZO_fin
    Inherits CLS_GARREZO


    ''' <summary>
    ''' Splits overtime concepts 10, 17 and 18 into exempt and taxable parts against one shared cap,
    ''' and prices concept 11 as fully taxable. Each exempt part goes to its EX concept and each
    ''' taxable part is added to PGR1, so PGR1 must already hold its running value. The cap is the
    ''' daily UMA (when Exento_UMA is set) or SalarioMinimoDf, times 5, times 1 or 2. Concept 17 may
    ''' only use what EX10 left of the cap, and 18 only what EX10 and EX17 left, so the three blocks
    ''' must stay in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORe As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPEriodoe As CLS_PERIODO = mPERIODO
                ' The multiplier comes only from concept 10's Cap1 and is reused for the caps of
                ' 17 and 18: a Cap1 of 8 gives 1, and a Cap1 of 9 or more gives 2, which doubles
                ' the cap.
                Dim mNumDoble As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' Resetting these first means that if concept 10 is captured with both or neither
                ' of Cap1 and Cap2 set, its Total ends at 0 and EX10 adds nothing to the cap
                ' checks of 17 and 18.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                If .Item("10").Capturado Then
                    ' Cap1 alone is a quantity priced at the daily wage over 8, times 2 per unit;
                    ' Cap2 alone is a ready amount. Example: wage 400 and Cap1 6 give 400 / 8 =
                    ' 50, times 2 = 100, times 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = mTRABAJADORe.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    Dim mUMA As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a UMA of 100 with multiplier 1 gives a cap of 500, and with
                    ' multiplier 2 a cap of 1000.
                    Dim mExenTo As Double = mUMA * 5 * mNumDoble

                    '--modificaciones 28-12-11
                    If mTRABAJADORe.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below the minimum wage the whole amount is exempt, Gravado is 0
                        ' and nothing is added to PGR1.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount may be exempt, up to the cap. Total 600 with cap 500:
                        ' the half of 300 fits, so EX10 and Exento are 300 and PGR1 grows by 300.
                        ' Total 1400: the half of 700 exceeds the cap, so Exento is 500 and 900
                        ' goes to PGR1.
                        If ((.Item("10").Total / 2) <= mExenTo) Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mExenTo
                            .Item("PGR1").Total += .Item("10").Total - mExenTo
                            .Item("10").Exento = mExenTo
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If
                If .Item("11").Capturado Then
                    ' Priced at the daily wage over 8, times 3 per unit of Cap1, with no Cap2
                    ' alternative. The whole amount is taxable and goes to PGR1.
                    .Item("11").Total = mTRABAJADORe.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    ' Unlike concept 10, each unit of Cap1 here is priced at twice the full daily
                    ' wage.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADORe.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    Dim mUMA As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExenTo As Double = mUMA * 5 * mNumDoble

                    '--modificaciones 28-12-11
                    If mTRABAJADORe.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap left for 17 is the cap minus what EX10 already used. Example:
                        ' cap 1000, EX10 300 and a Total for 17 of 1600. The half is 800, and 800
                        ' + 300 exceeds 1000, so EX17 = 700 and 1600 − 700 = 900 goes to PGR1.
                        If (.Item("17").Total / 2 + .Item("EX10").Total <= mExenTo) Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mExenTo - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mExenTo - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADORe.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2

                    Dim mUMA As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExenTo As Double = mUMA * 5 * mNumDoble

                    '--modificaciones 28-12-11
                    If mTRABAJADORe.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Three concepts now share the cap. The half of 18 is exempt only if it
                        ' fits alongside EX10 and EX17. Otherwise 18 gets whatever remains, which
                        ' can be zero or negative once 10 and 17 have used it all.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mExenTo) Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mExenTo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mExenTo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Floors EX18's Total at zero when 10 and 17 already exhausted the cap.
                        ' This check runs only in the above-minimum-wage branch.
                        If .Item("EX18").Total <= 0.0# Then .Item("EX18").Total = 0.0


                    End If

                End If
            End With
        Catch ex As Exception
            ' An exception stops the remaining blocks and leaves the concepts already updated as
            ' they are. It is shown in a message box rather than rethrown.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays vacation for the current service year up to the termination date, or takes a captured
    ''' value. The result is fully taxable and is added to PGR1 in both branches.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' A captured Cap1 is a day count priced at the daily wage. Cap2 is a
                            ' ready amount, used only when Cap1 is 0.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' Counting starts at the date fnUltimoAniversario returns for the hire
                        ' date. If the termination date falls before it, the start moves back one
                        ' year so the span does not run backwards.
                        Dim mAniverInicial As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mAniverInicial Then
                            mAniverInicial = DateAdd(DateInterval.Year, -1, mAniverInicial)
                        End If

                        ' DateDiff counts whole days, and the +1 makes both ends inclusive.
                        ' Example: 1 March to 12 May gives 72 + 1 = 73 days.
                        Dim i As Integer = DateDiff(DateInterval.Day, mAniverInicial, mFINIQUITO.FechaBaja) + 1
                        Dim mVacPorDia As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        ' Vacation days accrue evenly over 365 days. A benefit of 12 days over 73
                        ' days gives 12 / 365 * 73 = 2.4 days, which at a wage of 500 is an amount
                        ' of 1200.
                        Dim mDiasVacacionesProporcion As Double = mVacPorDia * i
                        Dim mImporteVacaciones As Double = mDiasVacacionesProporcion * mTRABAJADOR.SueldoDiario
                        Dim mPrimaVacacionalPro As Double = (mImporteVacaciones + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 is overwritten with the computed day count, so the entry carries
                        ' both the days and the amount.
                        .Item("20A").Cap1 = mDiasVacacionesProporcion
                        .Item("20A").Total = mImporteVacaciones
                        .Item("PGR1").Total += mImporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays a stored vacation balance at the daily wage, fully taxable. A captured Cap1 is the
    ''' balance. Otherwise the balance comes from gdtVacacionesSaldos, and only when the
    ''' settlement's PagaVac is "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoe As CLS_PERIODO = mPERIODO
                Dim mFINIQUITOe As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

                ' These are Integer locals, so a fractional balance from Cap1 or from the table is
                ' rounded to whole days. They stay 0 when nothing is found.
                Dim mSaldoVac As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0

                If .Item("20B").Capturado Then
                    mSaldoVac = .Item("20B").Cap1
                Else
                    Dim mRow As DataRow()
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' If the worker key matches several rows, only the first row is used.
                        mRow = gdtVacacionesSaldos.Select("CLAVE_TRABAJADOR = '" + mFINIQUITO.ClaveTrabajador + "'")
                        If mRow.Length > 0 Then
                            mSaldoVac = mRow(0)("SALDO")
                            mPrestacion = mRow(0)("PRESTACION")
                            mDuracion = mRow(0)("DURACION")
                            .Item("20B").Cap1 = mSaldoVac
                            .Item("20B").Cap2 = mPrestacion
                            .Item("20B").Cap3 = mDuracion
                        End If
                    End If
                End If

                ' These writes run in every case. A captured entry keeps its Cap1 but ends with
                ' Cap2 and Cap3 at 0, and a worker without a row, or with PagaVac other than "SI",
                ' ends with all three at 0 and a Total of 0.
                .Item("20B").Cap1 = mSaldoVac
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion

                ' Example: a balance of 6 days at a wage of 450 gives 2700, all of it in Gravado.
                Dim mImporte As Double = mSaldoVac * mTRABAJADORe.SueldoDiario
                .Item("20B").Total = mImporte
                .Item("20B").Exento = 0.0
                .Item("20B").Gravado = .Item("20B").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium calculations and passes
    ''' both the same worker, period and collections.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoe As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mCONCEPTOSANUALESe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                '--revisa si se afecta la prima vacacional
                If .Item("21").Capturado Then
                    ' A captured entry always has Cap2 forced to 25 before the captured
                    ' calculation runs, whatever value was entered.
                    .Item("21").Cap2 = 25
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORe, mPeriodoe, mCONCEPTOSe, mCONCEPTOSANUALESe)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORe, mPeriodoe, mCONCEPTOSe, mCONCEPTOSANUALESe)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the year-end bonus for the part of the year worked, or takes a captured amount. It
    ''' then splits the bonus into exempt and taxable parts against an annual cap, reduced by the
    ''' exemption already granted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORe As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPeriodoe As CLS_PERIODO = mPERIODO

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Here Cap1 is an amount, not a day count. Cap2 is used only if Cap1 is 0.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    ' The start is 1 January of the termination year, or the hire date if that
                    ' is later.
                    Dim mFechaIngreso As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso > mFechaIngreso Then
                        mFechaIngreso = mFINIQUITO.FechaIngreso
                    End If

                    ' Absences are counted by rows: each row of type F, P, X or S dated inside the
                    ' span removes one day. Without a table nDias stays 0.
                    Dim dtAusentismos As DataTable = mTRABAJADORe.GetAusentismos
                    Dim strSQL As String = ""
                    Dim r() As DataRow
                    Dim nDias As Integer

                    If dtAusentismos IsNot Nothing Then
                        strSQL = "(fecha_ausentismo>=#" + Format(mFechaIngreso, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        r = dtAusentismos.Select(strSQL)
                        nDias = r.Length
                    End If

                    ' Inclusive day count less absences. Example: 1 January to 31 March of a
                    ' common year is 90 days, and 2 absences leave 88. A benefit of 15 days gives
                    ' 15 / 365 * 88 ≈ 3.62 days, which at wage 300 is about 1084.93.
                    Dim mDiasAguinaldoProporcion As Integer = DateDiff(DateInterval.Day, mFechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mDiasAguinaldoProporcion = mDiasAguinaldoProporcion - nDias
                    Dim mProporcionAguinaldoXdia As Double = mTRABAJADORe.PrestacionAguinaldo / 365
                    Dim mDiasPerido As Integer = mDiasAguinaldoProporcion
                    Dim mPagoAguinaldoPro As Double = mProporcionAguinaldoXdia * mDiasPerido * mTRABAJADORe.SueldoDiario

                    ' Cap1 stores the bonus days earned and Cap3 the days counted.
                    .Item("30").Cap1 = mProporcionAguinaldoXdia * mDiasPerido
                    .Item("30").Cap3 = mDiasPerido
                    .Item("30").Total = mPagoAguinaldoPro
                End If
                Dim mExento_30 As Double
                ' The annual cap is 30 days of UMA (or minimum wage), less the EX30 already
                ' accumulated this year, floored at 0. Example: UMA 100 gives 3000, and with 1000
                ' accumulated 2000 remains. A Total of 2500 then has 2000 exempt and 500 taxable.
                mExento_30 = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mExento_30 = mExento_30 - mANUALES.Item("EX30").AcumuladoAnual

                mExento_30 = IIf(mExento_30 < 0, 0, mExento_30)

                ' A Total exactly equal to a positive remaining cap matches none of these
                ' branches, so EX30, Exento and Gravado keep the values they had on entry.
                If .Item("30").Total > mExento_30 And mExento_30 > 0 Then
                    .Item("EX30").Total = mExento_30
                    .Item("30").Exento = mExento_30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < mExento_30 And mExento_30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mExento_30 = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32 from the first nonzero captured value. If not captured, it uses the
    ''' first nonzero of the settlement's amount, months, days and seniority days. Only Total and
    ''' Cap1 are written here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured Cap1 is a day count at the daily wage. Cap2 and Cap3 are
                        ' ready amounts, tried in that order.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A settlement with key F05 is priced at the integrated wage; every other key
                    ' uses the daily wage.
                    Dim mSueldo As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                    ' With a fixed amount, Cap1 records the equivalent days: 12000 at a wage of
                    ' 400 is 30 days. Months count as 30 days each, so 3 months at 400 is 90 days
                    ' and 36000. When all four settlement fields are 0, Total and Cap1 keep their
                    ' prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mSueldo
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mSueldo
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias) * mSueldo
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias) * mSueldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 32A from captured values in the same order as concept 32. If not captured,
    ''' it uses the settlement's seniority days and the worker's Antiguedad.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32A")
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim mSueldo As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                    ' The two 365s cancel, so Cap1 is AntiguedadDias times Antiguedad. Example: 20
                    ' and 5 give 100 days, which at a wage of 400 is a Total of 40000.
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mSueldo * mCONCEPTOS.Item("32A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice the UMA (when AplicaUma is "SI") or
    ''' at twice the minimum wage.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A captured Cap1 is a day count priced at the capped wage. Cap2 is a ready
                    ' amount.
                    If mTRABAJADOR.SueldoDiario > (mUMA * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Total is the capped wage times PrimaAntiguedad times Antiguedad, and both
                ' factors are copied to Cap1 and Cap3. Example: a UMA of 100 caps the wage at 200,
                ' so a wage of 350 is priced at 200. With factors 12 and 4 the Total is 200 * 12 *
                ' 4 = 9600.
                If mTRABAJADOR.SueldoDiario > (mUMA * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Cap3 = (mTRABAJADOR.Antiguedad)
                    mCONCEPTOS.Item("33").Total = (mUMA * 2) * mFINIQUITO.PrimaAntiguedad * (mTRABAJADOR.Antiguedad)
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Cap3 = (mTRABAJADOR.Antiguedad)
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * (mTRABAJADOR.Antiguedad)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 44 as a fully exempt amount and sets EX44 to it by assignment.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so p_44 must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento

                Else
                    ' When balance 54 exists, Total and Exento start from it; otherwise they keep
                    ' whatever they held. In both cases concept 42's Total for this run is added,
                    ' so concept 42 must be computed beforehand. Example: balance 5000 and a 42 of
                    ' 250 give 5250, all exempt.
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
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like p_44 for concept 44A with balance 54A, except that it adds its exempt amount to
    ''' EX44 instead of replacing it. EX44 therefore ends as the sum of both concepts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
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
                    ' Concept 42's Total is added here as well as in p_44, so it counts in both 44
                    ' and 44A.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45 only at month end or when captured, caps it at an exempt limit, and
    ''' mirrors the result into concept 49 with its exempt and taxable split. It runs only when DVIG
    ''' is positive or 45 is captured; otherwise no concept is touched.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodoe As CLS_PERIODO = mPERIODO
            If mCONCEPTOS.Item("DVIG").Total > 0 Or mCONCEPTOS.Item("45").Capturado Then
                ' Days are this run's DVIG and DVAC plus those accumulated in the month.
                ' mDiasVenMed holds the month-accumulated amounts of concepts 01, 05 and 20.
                Dim mDias As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total

                Dim mDiasANT As Integer = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                Dim mDiasVenMed As Double = mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual

                ' For a worker hired within the period, the month's earlier days and amounts are
                ' ignored.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    mDiasANT = 0
                    mDiasVenMed = 0
                End If


                Dim mUMA As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The limit is 15.2 days of UMA (or minimum wage), rounded to whole units;
                ' Math.Round rounds halves to even. Example: a UMA of 100 gives 1520.
                Dim mExenTo As Double = mUMA * 15.2
                mExenTo = Math.Round(mExenTo, 0)

                Dim mValeTrabajo As Double = 0
                ' Outside month end and without capture, mValeTrabajo stays 0, so 45 and 49 are
                ' written as 0.
                If mPERIODO.IsMesFin Or mCONCEPTOS.Item("45").Capturado Then
                    If mCONCEPTOS.Item("45").Capturado Then
                        If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                            mValeTrabajo = mCONCEPTOS.Item("45").Cap1
                        Else
                            mValeTrabajo = 0
                        End If
                    Else
                        Dim nPorcVDesp As Double
                        ' Worker types starting with "S" get a day-based amount. Example: UMA 100
                        ' with 20 current days and 10 earlier days gives 100 * 10 / 30 * 30 =
                        ' 1000. Other types get a percentage of the sum of concepts 01, 05 and 20
                        ' plus their month accumulation.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            nPorcVDesp = gPARAMS02.ValesDespensaSp
                            mValeTrabajo = mUMA * 10 / 30 * (mDias + mDiasANT)
                        Else
                            nPorcVDesp = gPARAMS02.ValesDespensaCp
                            mValeTrabajo = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mDiasVenMed) * nPorcVDesp
                        End If

                        If mValeTrabajo > mExenTo Then mValeTrabajo = mExenTo

                        ' Only fractions strictly above one half round up: 1234.51 becomes 1235,
                        ' while 1234.5 becomes 1234. Captured values skip both the cap and this
                        ' rounding.
                        If mValeTrabajo - (Decimal.Truncate(mValeTrabajo)) > 0.5 Then
                            mValeTrabajo = (Decimal.Truncate(mValeTrabajo) + 1)
                        Else
                            mValeTrabajo = (Decimal.Truncate(mValeTrabajo))
                        End If
                    End If
                End If

                mCONCEPTOS.Item("45").Total = mValeTrabajo

                ' The exempt part is the amount up to the limit. EXEN gains the exempt part and
                ' PGR1 gains the rest, so both must already hold their running values. Example: a
                ' captured 1800 with limit 1520 gives 1520 exempt and 280 taxable.
                Dim nEx49 As Double = IIf(mCONCEPTOS.Item("45").Total <= mExenTo, mCONCEPTOS.Item("45").Total, mExenTo)
                mCONCEPTOS.Item("EX49").Total = nEx49
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total

                mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                mCONCEPTOS.Item("49").Exento = nEx49
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 49Y from the first nonzero captured value, or from balance 64 when one exists.
    ''' No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without balance 64, the Total keeps its prior value.
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Handles only a captured entry: Total takes the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' An entry that is not captured keeps its Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Hands the whole tax step to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. Because it is
    ''' Overridable, a derived class can replace it. ProcesarCalculoFiniquito uses this method for
    ''' concept 51.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes income tax by projecting this run's taxable income to gPARAMS02.DiasProyecta days,
    ''' applying the tax and credit tables, and scaling the results back to the days paid. With no
    ''' days it works on the month-accumulated totals instead. At month end a negative tax may
    ''' become a refund in concept 800.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPeriodoe As CLS_PERIODO = mPERIODO
                Dim moConA As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta

                ' Days paid are this run's DVIG, DVAC and DPEND. mDiasANT and mDiasTOT come from
                ' the monthly accumulations.
                Dim mDias As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total
                Dim mDiasANT As Double = moConA("DVIG").AcumuladoMensual + moConA("DVAC").AcumuladoMensual + moConA("DPEND").AcumuladoMensual
                Dim mDiasTOT As Double = mDias + mDiasANT
                Dim mIMPGRA As Double
                ' Example: a PGR1 of 3000 over 15 days with DiasProyecta 30 projects to 6000. With
                ' 0 days the base is the month's accumulated PGR1 plus this run's.
                If mDias > 0 Then
                    mIMPGRA = (mCONCEPTOS("PGR1").Total / mDias) * mDiasProyecta
                Else
                    mIMPGRA = moConA("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total
                End If

                ' Each table lookup is keyed on the projected base. Only the tax row and the
                ' credit row's CuotaFija feed the results below, and SUBS is set to 0.
                Dim mImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIMPGRA)
                Dim mSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIMPGRA)
                Dim mCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIMPGRA)

                Dim mLimInf As Double = mImpuestos.LimiteInferior
                Dim mCuoFija As Double = mImpuestos.CuotaFija
                Dim mTasa As Double = mImpuestos.Excedente / 100


                '----------Calculo del impuesto total
                Dim mImpuesto As Double = ((mIMPGRA - mLimInf) * mTasa) + mCuoFija
                ' Tax is (base − lower limit) × rate + fixed fee. Base 6000, limit 5000, rate 10%
                ' and fee 300 give 400, and 400 / 30 * 15 = 200 goes to IMP1. With no days, the
                ' tax already booked this month is subtracted instead.
                If mDias > 0 Then
                    mCONCEPTOS("IMP1").Total = (mImpuesto / mDiasProyecta) * mDias
                Else
                    mCONCEPTOS("IMP1").Total = mImpuesto - moConA("IMP1").AcumuladoMensual
                End If

                '----------calculo del subsidio total
                mCONCEPTOS("SUBS").Total = 0

                '----------calculo del credito total
                Dim mCredito1 As Double = mCredito.CuotaFija
                If mDias > 0 Then
                    ' The credit is scaled the same way, or reduced by the month's accumulated
                    ' credit when there are no days.
                    mCONCEPTOS("CRED").Total = (mCredito1 / mDiasProyecta) * mDias
                Else
                    mCONCEPTOS("CRED").Total = mCredito1 - moConA("CRED").AcumuladoMensual
                End If

                'ISR
                Dim mRes As Double
                ' A positive difference is tax due in 51. Otherwise 51 is 0 and the negative
                ' difference goes to 51A, except with no days, where 51A is 0 and CRED is lowered
                ' to IMP1 so the two cancel.
                mRes = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If mRes > 0 Then
                    mCONCEPTOS("51").Total = mRes
                    mCONCEPTOS("51A").Total = 0.0
                Else
                    mCONCEPTOS("51").Total = 0.0
                    mCONCEPTOS("51A").Total = mRes
                    If mDias <= 0 Then
                        mCONCEPTOS("51A").Total = 0.0
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("IMP1").Total
                    End If
                End If

                If mPeriodoe.IsMesFin Then
                    Dim mNumDaysInMonth As Integer
                    Dim mDiasCompensacionISR As Double
                    ' Month length comes from the period's start date and divides the credit in
                    ' the refund case below.
                    mNumDaysInMonth = Date.DaysInMonth(Year(mPeriodoe.FechaInicial), Month(mPeriodoe.FechaInicial))
                    mDiasCompensacionISR = 0.0
                    ' Compensation days are paid days (DVIG, SEPD, DPEND and DVAC) minus absences
                    ' and incapacity, for this run plus the month accumulation. Incapacity is
                    ' taken as a positive count whatever its sign.
                    mDiasCompensacionISR += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                    mDiasCompensacionISR -= mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total)

                    mDiasCompensacionISR += moConA.Item("DVIG").AcumuladoMensual + moConA.Item("SEPD").AcumuladoMensual + moConA.Item("DPEND").AcumuladoMensual + moConA.Item("DVAC").AcumuladoMensual
                    mDiasCompensacionISR -= moConA.Item("DAUS").AcumuladoMensual + IIf(moConA.Item("DINCAP").AcumuladoMensual < 0, moConA.Item("DINCAP").AcumuladoMensual * -1, moConA.Item("DINCAP").AcumuladoMensual)

                    ' Only a negative IMP1 changes anything here. With Aplica_Dev_ISR, 800
                    ' receives the negated tax and 51A becomes −CRED / days in month ×
                    ' compensation days; for example, CRED 300 in a 30-day month with 15 days
                    ' gives −150. If PERC is not positive, IMP1, CRED and 800 are then cleared.
                    ' Without Aplica_Dev_ISR, IMP1, CRED, 51 and 51A are all cleared.
                    If mTRABAJADOR.Aplica_Dev_ISR = True And mCONCEPTOS("IMP1").Total < 0 Then
                        mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = (mCONCEPTOS("CRED").Total / mNumDaysInMonth) * mDiasCompensacionISR * -1
                        If mCONCEPTOS("PERC").Total <= 0 Then
                            mCONCEPTOS("IMP1").Total = 0.0
                            mCONCEPTOS("CRED").Total = 0.0
                            mCONCEPTOS("800").Total = 0
                        End If
                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And mCONCEPTOS("IMP1").Total < 0 Then
                        mCONCEPTOS("IMP1").Total = 0.0
                        mCONCEPTOS("CRED").Total = 0.0
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 53 to concept 45's Total unless 53 is captured. A captured nonzero Cap1
    ''' overrides both 53 and 45, while a captured Cap1 of 0 changes neither. This must run after
    ''' concept 45 is computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles only a captured entry, taking the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' Otherwise the Total is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim moCon44B As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 or from the worker's DiasTrabajados less DVAC, floored at 0. DVAC must
    ''' already hold its value. ProcesarCalculoFiniquito uses this variant.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mInhabilesAusentismos As Integer = 0
        Try
            With mTRABAJADOR
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoe As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' A nonzero Cap1 wins even when the entry is not marked captured. Example: 15 days
                ' worked with 4 vacation days gives a DVIG of 11.
                If mCONCEPTOS.Item("DVIG").Cap1 <> 0 Or mCONCEPTOS.Item("DVIG").Capturado Then
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Cap1
                Else
                    mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                End If
                If mCONCEPTOS("DVIG").Total < 0.0 Then mCONCEPTOS("DVIG").Total = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like c_DVIG_DiasTrabajados_FIN2, but when gPARAMS02.PagoConfianza is on it limits days
    ''' at month end to 15 for worker types other than "SA".
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mInhabilesAusentismos As Integer = 0
        Try
            With mTRABAJADOR
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoe As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS.Item("DVIG").Cap1 <> 0 Or mCONCEPTOS.Item("DVIG").Capturado Then
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If Not (mTRABAJADOR.TipoTrabajador.Trim = "SA") And mPERIODO.IsMesFin Then
                            ' The 15-day limit applies only when the period has at least 15 days
                            ' and more than 15 were worked. Example: 20 days worked with 3
                            ' vacation days gives 15 − 3 = 12.
                            If mPeriodoe.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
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
                End If
                If mCONCEPTOS("DVIG").Total < 0.0 Then mCONCEPTOS("DVIG").Total = 0.0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts absence days in the period and subtracts them from DVIG, so DVIG must be computed
    ''' first and this must run only once per calculation. A captured entry takes Cap1 and leaves
    ''' DVIG unchanged.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mTRABAJADOR
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOe As CLS_PERIODO = mPERIODO

                mCONCEPTOS("DAUS").Total = 0

                If mCONCEPTOS("DAUS").Capturado Then
                    mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DAUS").Cap1
                Else


                    Dim cFechaInicial As Date
                    Dim cFechaFinal As Date
                    ' With TipoCorteIncapacidades "A" the window is the period's cut dates;
                    ' otherwise it is the period's own dates. A last movement inside the window
                    ' moves the start up to that date.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        cFechaInicial = mPERIODOe.FechaCorteInicial
                        cFechaFinal = mPERIODOe.FechaCorteFinal
                    Else
                        cFechaInicial = mPERIODOe.FechaInicial
                        cFechaFinal = mPERIODOe.FechaFinal
                    End If

                    If mTRABAJADORe.FechaUltimoMov >= cFechaInicial And mTRABAJADORe.FechaUltimoMov <= cFechaFinal Then
                        cFechaInicial = mTRABAJADORe.FechaUltimoMov
                    End If

                    Dim nDiasFaltas As Integer


                    Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                    Dim strSQL As String = ""
                    Dim r() As DataRow

                    ' Each matching row of type F, O, P, R, S or PE counts as one day. Without a
                    ' table the count stays 0. Example: a DVIG of 15 with 2 matching rows becomes
                    ' 13, and with 20 rows it floors at 0.
                    If dtAusentismos IsNot Nothing Then
                        strSQL = "(fecha_ausentismo>=#" + Format(cFechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(cFechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','O','P','R','S','PE'))"
                        r = dtAusentismos.Select(strSQL)
                        nDiasFaltas = r.Length
                    End If

                    mCONCEPTOS("DAUS").Total = nDiasFaltas

                    mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                    If mCONCEPTOS("DVIG").Total < 0.0 Then mCONCEPTOS("DVIG").Total = 0.0

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts incapacity rows (type I) under the same window rules as c_DAUS_DiasAusentismos_FIN,
    ''' or takes a captured Cap1. Unlike absences, the count does not change DVIG; the tax and IMSS
    ''' provision steps in this class subtract DINCAP themselves. Being Overridable, it can be
    ''' replaced by a derived class.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasFaltasEnfermedad As Integer = 0
        Dim mDiasFALT As Integer = 0

        Try
            With mTRABAJADOR
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPeriodoe As CLS_PERIODO = mPERIODO

                If mCONCEPTOS("DINCAP").Capturado Then
                    mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                Else
                    '-------------------------------------------------------
                    Dim cFechaInicial As Date
                    Dim cFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        cFechaInicial = mPeriodoe.FechaCorteInicial
                        cFechaFinal = mPeriodoe.FechaCorteFinal
                    Else
                        cFechaInicial = mPeriodoe.FechaInicial
                        cFechaFinal = mPeriodoe.FechaFinal
                    End If
                    ' A last movement inside the window moves its start to that date, so
                    ' incapacity rows dated before it are not counted.
                    If mTRABAJADORe.FechaUltimoMov >= cFechaInicial And mTRABAJADORe.FechaUltimoMov <= cFechaFinal Then
                        cFechaInicial = mTRABAJADORe.FechaUltimoMov
                    End If

                    Dim dtAusentismo As DataTable = mTRABAJADOR.GetAusentismos
                    Dim strSQL As String = ""
                    Dim R() As DataRow
                    Dim nDiasIncap As Integer = 0

                    If dtAusentismo IsNot Nothing Then
                        strSQL = "(fecha_ausentismo>=#" + Format(cFechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(cFechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                        R = dtAusentismo.Select(strSQL)
                        nDiasIncap = R.Length
                    End If
                    mCONCEPTOS.Item("DINCAP").Total = nDiasIncap

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Rounds net pay to whole units and books the difference in REDO. REDO is added to DEDU so
    ''' that PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to even. Example: 1000.40 − 200 = 800.40, rounded to
                ' 800, so REDO is 0.40 and DEDU becomes 200.40. A net of 800.60 gives a TOTA of
                ' 801, a REDO of −0.40 and a DEDU of 199.60, and 800.50 gives 800.
                Dim redondeo As Double = System.Math.Round(.Item("TOTA").Total, 0)
                Dim ajuste_signo As Double = .Item("TOTA").Total - redondeo

                ajuste_signo = Math.Round(ajuste_signo, 2)

                .Item("REDO").Total = ajuste_signo

                .Item("TOTA").Total = redondeo

                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the worker, period and concepts to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. In
    ''' ProcesarCalculoFiniquito it runs after concepts 32, 32A, 32B and 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the PIMSP provision as the sum of eight components. Each is a wage (or a UMA-based
    ''' cap) times a day count times a percentage from the rates table or the worker's risk row. Two
    ''' of the components are also stored separately in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODOe As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' All thresholds derive from one daily base, the UMA when AplicaUma is "SI" and the
            ' minimum wage otherwise. cTresUMAS is 25 times this base and cUNAUMA is 3 times it.
            Dim cUMA As Double = IIf(mCONCEPTOSe.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim cTresUMAS As Double = cUMA * 25
            Dim cUNAUMA As Double = cUMA * 3

            ' Rates come from the newest row with FECHA on or before the period's start date. With
            ' no row, every rate stays 0 and so does the provision.
            Dim rs() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODOe.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            Dim mPatCFP As Double = 0
            Dim mPatCPP As Double = 0
            Dim mPatPDP As Double = 0
            Dim mPatCRPP As Double = 0
            Dim mPatIVP As Double = 0
            Dim mPatGUARD As Double = 0
            Dim mPatRiesT As Double = 0
            Dim mPatRetiro As Double = 0
            Dim mPatCVP As Double = 0

            Dim mPatDTPT As Double = 0


            Dim mPatIVST As Double = 0

            If rs.Length > 0 Then
                With rs(0)
                    ' The cfp through ivst columns are read as stored, while retiro, cvp and APINF
                    ' become 0 when null.
                    mPatCFP = .Item("cfp")
                    mPatCPP = .Item("cpp")
                    mPatPDP = .Item("pdp")
                    mPatCRPP = .Item("crpp")
                    mPatIVP = .Item("ivp")
                    mPatGUARD = .Item("guard")
                    mPatIVST = .Item("ivst")
                    mPatRetiro = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    mPatCVP = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    mPatDTPT = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)


                End With
            End If

            ' The days paid here are DVIG, DVAC and DPEND. Absences and incapacity are subtracted
            ' per component below.
            Dim mDias As Double = mCONCEPTOSe.Item("DVIG").Total + mCONCEPTOSe.Item("DVAC").Total + mCONCEPTOSe.Item("DPEND").Total

            Dim mDiasAUS As Integer = mCONCEPTOSe.Item("DAUS").Total
            Dim nDiasIncap As Integer = mCONCEPTOSe.Item("DINCAP").Total

            ' The worker's RIESGO_TRABAJO rate from gdtREgPATRONALES feeds mGuard2. With no row,
            ' the rate is 0.
            Dim rp() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")
            If rp.Length > 0 Then
                With rp(0)
                    mPatRiesT = .Item("RIESGO_TRABAJO")
                End With
            Else
                mPatRiesT = 0

            End If

            ' mEnfM1, computed just below, uses the period's own Dias less incapacity rather than
            ' the days paid, and always prices at the base, not the worker's wage.
            Dim mEnfM1 As Double
            Dim mEnfM2 As Double
            Dim mInvVid2 As Double
            Dim mRiesT2 As Double
            Dim mGuard2 As Double
            Dim mRetiro2 As Double
            Dim mCesantInv2 As Double

            'Calculo de los conceptos patronales mes actual
            mEnfM1 = (cUMA * (mPERIODOe.Dias - nDiasIncap)) * (mPatCFP / 100)

            ' Only the wage above 3 times the base attracts this rate. Example: base 100, wage
            ' 500, 15 days and 1.1% give (500 − 300) * 15 * 0.011 = 33.
            If mTRABAJADOR.SueldoIntegrado > cUNAUMA Then
                mEnfM2 = ((mTRABAJADOR.SueldoIntegrado - cUNAUMA) * (mDias - nDiasIncap) * (mPatCPP / 100))
            Else
                mEnfM2 = 0
            End If

            ' These two use days paid less incapacity. mGuard2 and the components after it also
            ' subtract absences.
            mInvVid2 = (mTRABAJADOR.SueldoIntegrado * (mDias - nDiasIncap) * (mPatPDP / 100))
            mRiesT2 = (mTRABAJADOR.SueldoIntegrado * (mDias - nDiasIncap) * (mPatCRPP / 100))
            mGuard2 = (mTRABAJADOR.SueldoIntegrado * (mDias - (nDiasIncap + mDiasAUS)) * (mPatRiesT / 100))

            ' At or above 25 times the base, the wage is replaced by the base times the ivst value
            ' from the rates row; below it, the integrated wage is used.
            If mTRABAJADOR.SueldoIntegrado >= cTresUMAS Then
                mCesantInv2 = cUMA * mPatIVST * (mDias - (nDiasIncap + mDiasAUS)) * (mPatIVP / 100)
            Else
                mCesantInv2 = mTRABAJADOR.SueldoIntegrado * (mDias - (nDiasIncap + mDiasAUS)) * (mPatIVP / 100)
            End If

            ' mRetiro2 is priced with the rate from the guard column.
            mRetiro2 = (mTRABAJADOR.SueldoIntegrado * (mDias - (nDiasIncap + mDiasAUS)) * (mPatGUARD / 100))

            Dim mCesanVejezPatronal As Double
            Dim mAportPatronFondosSIEFOREG As Double


            ' Uses the same 25-times threshold and ivst substitution as above, with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= cTresUMAS Then
                mCesanVejezPatronal = cUMA * mPatIVST * (mDias - (nDiasIncap + mDiasAUS)) * (mPatCVP / 100)
                mAportPatronFondosSIEFOREG = cUMA * mPatIVST * (mDias) * (mPatDTPT / 100)


            Else
                mCesanVejezPatronal = mTRABAJADOR.SueldoIntegrado * (mDias - (nDiasIncap + mDiasAUS)) * (mPatCVP / 100)
                mAportPatronFondosSIEFOREG = mTRABAJADOR.SueldoIntegrado * (mDias) * (mPatDTPT / 100)

            End If

            ' PROIV and PROCV keep these two components on their own. PIMSP adds them to mEnfM1,
            ' mEnfM2, mInvVid2, mRiesT2, mGuard2 and mRetiro2.
            mCONCEPTOSe.Item("PROIV").Total = (mCesantInv2)
            mCONCEPTOSe.Item("PROCV").Total = (mCesanVejezPatronal)

            mCONCEPTOSe.Item("PIMSP").Total = (mEnfM1 + mEnfM2 + mInvVid2 + mRiesT2 + mGuard2 + mCesantInv2 + mRetiro2 + mCesanVejezPatronal)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provisions 5% of the integrated wage over the days paid less absences.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mTRABAJADORe As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mDias As Double = mCONCEPTOSe.Item("DVIG").Total + mCONCEPTOSe.Item("DVAC").Total + mCONCEPTOSe.Item("DPEND").Total
                ' CType to Integer rounds a fractional absence count to the nearest whole number,
                ' with halves going to even.
                Dim mDiasAUS As Integer = CType(mCONCEPTOSe.Item("DAUS").Total, Integer)

                ' Example: wage 500, 15 days and 1 absence give 500 * 14 * 0.05 = 350.
                mCONCEPTOSe.Item("PINFP").Total = (mTRABAJADORe.SueldoIntegrado * (mDias - mDiasAUS)) * 0.05

            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same base as PINFP, at 2%.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim mDiasAUS As Integer = CType(.Item("DAUS").Total, Integer)
                ' Example: wage 500 over 15 days with 1 absence gives 500 * 14 * 0.02 = 140.
                Dim mSar As Double = mTRABAJADOR.SueldoIntegrado * (mDias - mDiasAUS) * 0.02

                .Item("SAR").Total = mSar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs the whole settlement in a fixed order on one shared concept collection: day counts,
    ''' perceptions, perception totals, deductions and tax, provisions, final totals and payment.
    ''' Each step reads totals that earlier steps wrote, so moving a call can change results without
    ''' any error.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            ' Day counts come first. DVIG is set before DAUS subtracts from it, and the pay, tax
            ' and provision steps read DVIG, DVAC, DAUS and DINCAP.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The FIN2 variant is used here, so the PagoConfianza 15-day limit does not apply.
            c_DVIG_DiasTrabajados_FIN2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' The same "F" argument is also passed to fnAplicaPercepciones and
            ' fnAplicaSaldoSyDeducciones below.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_10_HORAS_EXTRAS_FIN adds its taxable parts straight into PGR1, as
            ' p_20A_VacacionesProporcion does later.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A and 20B follow p_20_VACACIONES_, and the vacation premium comes after both.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concepts 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_ receives
            ' the collection.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_42_FondoAhorro comes first because 44 and 44A both add concept 42's Total. 44 runs
            ' before 44A because it assigns EX44 and 44A then adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' This calls p_45_ValesDespensa. d_53_VALES_DESPENSA_FIN below later copies concept 45
            ' into 53.
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC, EXEN and PGR1 totals are taken only after all perceptions are in place,
            ' including those from fnAplicaPercepciones and p_890Z_AJUSTE_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''---aplica las deducciones sin total y ausentismo
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            '51	Impuesto Sobre la Renta  
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            ' These follow the concept 51 tax call, which receives the settlement's AplicaPagoSubs
            ' flag.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after concept 45 exists. A captured nonzero 53 can still override 45 at this
            ' point.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ''-----100 Provision IMSS
            c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''-----110 Provision INFONAVIT
            c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''--------120 Provision Aguinaldo
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''''-----130 Provision Vacaciones
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Uses the same days less absences as the INFONAVIT provision above.
            c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----140 Provision prima vacacional
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed and DEDU totaled after every deduction and provision, before the
            ' payment steps read them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '----------------------------------------------------------------------
            '--------CHEQUES Y CUENTAS--------------------------------
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            ' The steps defined in this class catch their own exceptions, so this handler reports
            ' only what escapes from the other calls. Any steps after a failing call are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try


    End Sub



End Class
