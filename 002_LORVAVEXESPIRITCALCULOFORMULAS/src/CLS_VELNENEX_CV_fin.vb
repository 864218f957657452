' Computes a worker's final settlement on a shared concept collection: day counts, perceptions
' such as overtime, vacations, aguinaldo, indemnities, seniority premium and food vouchers, then
' ISR and other deductions, then net totals. ProcesarCalculoFiniquito drives the whole path. It
' calls inherited and local steps in a fixed order, because later steps read Totals and EX items
' that earlier ones wrote. Exemption limits come from gPARAMS02, with each concept choosing
' UMA_Diario or SalarioMinimoDf. Several steps read global tables for vacation balances, absences
' and incapacities. The ISR steps project the taxable sum to a month, tax it with tables 113 and
' 115, and scale the result back to the days paid, with separate reglamento 86 and 79 adjustments.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Final-settlement variant of CLS_VELNENEX_CV. Each step writes Total, Exento and Gravado on
''' concept items keyed by code. Most steps add their taxable share to PGR1 with +=, so PGR1
''' builds up across the whole sequence. Errors are shown in a message box and not rethrown, so
''' a failing step keeps whatever it had already written and the sequence goes on.
''' </summary>
Public Class CLS_VELNENEX_CV_fin : Inherits CLS_VELNENEX_CV

#Region "FINIQUITO"

    ''' <summary>
    ''' Overtime and the related items 17 and 18 share one exemption limit: five times the daily UMA
    ''' or minimum wage, times FactorImporte. Item 10 spends the limit first, then 17 and 18 take
    ''' only what EX10 and EX17 left. Item 11, when captured, is fully taxable. A worker whose daily
    ''' wage is at or below the minimum wage has 10, 17 and 18 fully exempt.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trab As CLS_TRABAJADOR = mTRABAJADOR
                Dim LocPer As CLS_PERIODO = mPERIODO

                ' Totals of 10, 11 and EX10 start at zero so values from before this call do not
                ' carry into the result. Items 17, 18, EX17 and EX18 are not reset here, so they
                ' keep their incoming values until a captured branch overwrites them.
                .ITEM("10").Total = 0
                .ITEM("11").Total = 0
                .ITEM("EX10").Total = 0
                Dim VDouble As Double
                Dim DblLimite As Double
                ' Taken from item 10's Cap1 and reused for 17 and 18: a Cap1 below 9 gives 1, and
                ' anything from 9 up gives 2, doubling every limit below. IIf evaluates both arms
                ' and returns Object, which is converted here to Integer.
                Dim FactorImporte As Integer = IIf(.ITEM("10").Cap1 < 9, 1, 2)

                If .ITEM("10").Capturado Then
                    ' Cap1 alone pays SueldoDiario / 8 * 2 per unit (wage 400, Cap1 3: 400/8*2*3 =
                    ' 300), and Cap2 alone is taken as the amount. With both or neither set, Total
                    ' stays at the zero written above.
                    If (.ITEM("10").Cap1 <> 0) And (.ITEM("10").Cap2 = 0) Then .ITEM("10").Total = Trab.SueldoDiario / 8 * 2 * .ITEM("10").Cap1
                    If (.ITEM("10").Cap1 = 0) And (.ITEM("10").Cap2 <> 0) Then .ITEM("10").Total = .ITEM("10").Cap2
                    ' Exento_UMA picks the base: UMA_Diario when true, otherwise SalarioMinimoDf.
                    ' With a base of 100 and factor 1, the limit is 500.
                    VDouble = IIf(.ITEM("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    DblLimite = VDouble * 5 * FactorImporte

                    ' At or below the minimum wage the whole Total is exempt, Gravado comes out
                    ' zero and PGR1 is not increased.
                    If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .ITEM("EX10").Total = .ITEM("10").Total
                        .ITEM("10").Exento = .ITEM("10").Total
                        .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                    Else
                        ' Otherwise half the Total is exempt up to the limit. With a limit of 500,
                        ' a Total of 800 gives half 400, exempt 400 and PGR1 += 400. A Total of
                        ' 1200 gives half 600, which is over the limit, so exempt is 500 and PGR1
                        ' += 700.
                        If .ITEM("10").Total / 2 <= DblLimite Then
                            .ITEM("EX10").Total = .ITEM("10").Total / 2
                            .ITEM("PGR1").Total += .ITEM("10").Total / 2
                            .ITEM("10").Exento = .ITEM("10").Total / 2
                            .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                        Else
                            .ITEM("EX10").Total = DblLimite
                            .ITEM("PGR1").Total += .ITEM("10").Total - DblLimite
                            .ITEM("10").Exento = DblLimite
                            .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                        End If
                    End If
                End If

                ' Each unit pays SueldoDiario / 8 * 3 and none of it is exempt, so the full amount
                ' goes to PGR1. When uncaptured, 11 stays at the zero set above.
                If .ITEM("11").Capturado Then
                    .ITEM("11").Total = Trab.SueldoDiario / 8 * 3 * .ITEM("11").Cap1
                    .ITEM("PGR1").Total += .ITEM("11").Total
                    .ITEM("11").Exento = 0
                    .ITEM("11").Gravado = .ITEM("11").Total - .ITEM("11").Exento
                End If

                ' Same amount rule as item 10 but at SueldoDiario * 2 per unit of Cap1, with no
                ' division by 8. The limit is rebuilt from 17's own Exento_UMA.
                If .ITEM("17").Capturado Then
                    If (.ITEM("17").Cap1 <> 0) And (.ITEM("17").Cap2 = 0) Then .ITEM("17").Total = Trab.SueldoDiario * 2 * .ITEM("17").Cap1
                    If (.ITEM("17").Cap1 = 0) And (.ITEM("17").Cap2 <> 0) Then .ITEM("17").Total = .ITEM("17").Cap2
                    VDouble = IIf(.ITEM("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    DblLimite = VDouble * 5 * FactorImporte

                    If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .ITEM("EX17").Total = .ITEM("17").Total
                        .ITEM("17").Exento = .ITEM("17").Total
                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                    Else
                        ' The limit is shared, and EX10 has already used part of it. With limit
                        ' 500, EX10 400 and Total 300: 150 + 400 = 550 exceeds 500, so EX17 = 100,
                        ' PGR1 += 200 and Gravado is 200.
                        If (.ITEM("17").Total / 2) + .ITEM("EX10").Total <= DblLimite Then
                            .ITEM("EX17").Total = .ITEM("17").Total / 2
                            .ITEM("PGR1").Total += .ITEM("17").Total / 2
                            .ITEM("17").Exento = .ITEM("17").Total / 2
                            .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                        Else
                            .ITEM("EX17").Total = DblLimite - .ITEM("EX10").Total
                            .ITEM("PGR1").Total += .ITEM("17").Total - .ITEM("EX17").Total
                            .ITEM("17").Exento = DblLimite - .ITEM("EX10").Total
                            .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                        End If
                    End If
                End If

                ' Same rule again, but the remaining room is the limit minus both EX10 and EX17.
                If .ITEM("18").Capturado Then
                    If (.ITEM("18").Cap1 <> 0) And (.ITEM("18").Cap2 = 0) Then .ITEM("18").Total = Trab.SueldoDiario * 2 * .ITEM("18").Cap1
                    If (.ITEM("18").Cap1 = 0) And (.ITEM("18").Cap2 <> 0) Then .ITEM("18").Total = .ITEM("18").Cap2
                    VDouble = IIf(.ITEM("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    DblLimite = VDouble * 5 * FactorImporte

                    If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .ITEM("EX18").Total = .ITEM("18").Total
                        .ITEM("18").Exento = .ITEM("18").Total
                        .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                    Else
                        ' With limit 500, EX10 300, EX17 100 and Total 400: 200 + 400 = 600
                        ' exceeds 500, so EX18 = 100 and PGR1 += 300.
                        If .ITEM("18").Total / 2 + .ITEM("EX10").Total + .ITEM("EX17").Total <= DblLimite Then
                            .ITEM("EX18").Total = .ITEM("18").Total / 2
                            .ITEM("PGR1").Total += .ITEM("18").Total / 2
                            .ITEM("18").Exento = .ITEM("18").Total / 2
                            .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                        Else
                            .ITEM("EX18").Total = DblLimite - .ITEM("EX10").Total - .ITEM("EX17").Total
                            .ITEM("PGR1").Total += .ITEM("18").Total - .ITEM("EX18").Total
                            .ITEM("18").Exento = DblLimite - .ITEM("EX10").Total - .ITEM("EX17").Total
                            .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                        End If
                        ' The floor at zero touches only EX18; the 18 Exento, Gravado and PGR1
                        ' lines before it have already used the figure as computed.
                        If .ITEM("EX18").Total <= 0 Then .ITEM("EX18").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay for the settlement. A captured 20A takes Cap1 as an amount or Cap2
    ''' as days times SueldoDiario; otherwise the days earned since the last anniversary are priced
    ''' at SueldoDiario. Either way the whole Total is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If (.ITEM("20A").Capturado) Then
                    If (.ITEM("20A").Cap1 <> 0) Then
                        .ITEM("20A").Total = .ITEM("20A").Cap1
                    ElseIf (.ITEM("20A").Cap2 <> 0) Then
                        .ITEM("20A").Total = .ITEM("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        .ITEM("20A").Total = 0
                    End If
                    .ITEM("PGR1").Total += .ITEM("20A").Total
                    .ITEM("20A").Exento = 0
                    .ITEM("20A").Gravado = .ITEM("20A").Total - .ITEM("20A").Exento
                Else
                    ' fnUltimoAniversario returns the hire-date anniversary in the current year if
                    ' it has already been reached, otherwise the previous year's.
                    Dim FechaUltimo As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    Dim DiasUltimoentreAniversarios As Integer
                    Dim DiasTrabajados As Integer
                    Dim FactorDiasProporc As Double
                    Dim VacacionesProp As Double
                    Dim ImportVacProp As Double
                    Dim ImportePrimaVac As Double

                    ' When the worker's leave date falls before that anniversary, the span is
                    ' measured from the anniversary one year earlier.
                    If mTRABAJADOR.FechaBaja < FechaUltimo Then
                        FechaUltimo = DateAdd(DateInterval.Year, -1, FechaUltimo)
                    End If
                    ' Both ends count, so a leave date on the start date itself gives 1 day.
                    DiasUltimoentreAniversarios = DateDiff(DateInterval.Day, FechaUltimo, mFINIQUITO.FechaBaja) + 1
                    DiasTrabajados = DiasUltimoentreAniversarios
                    ' PrestacionVacaciones is spread over 365 days. 12 days of entitlement and 73
                    ' days worked give 12/365*73 = 2.4 days, which at SueldoDiario 500 is 1200.
                    ' Cap1 keeps the 2.4 days.
                    FactorDiasProporc = mTRABAJADOR.PrestacionVacaciones / 365
                    VacacionesProp = FactorDiasProporc * DiasTrabajados
                    ImportVacProp = VacacionesProp * mTRABAJADOR.SueldoDiario
                    ImportePrimaVac = (ImportVacProp + .ITEM("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    .ITEM("20A").Cap1 = VacacionesProp
                    .ITEM("20A").Total = ImportVacProp
                    .ITEM("PGR1").Total += ImportVacProp
                    .ITEM("20A").Exento = 0
                    .ITEM("20A").Gravado = .ITEM("20A").Total - .ITEM("20A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_CV_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 20B is priced here: Cap1 days times SueldoDiario, otherwise zero, all
    ''' taxable and added to PGR1. ProcesarCalculoFiniquito calls this right after
    ''' p_20B_LiqSaldoVacaciones. For a captured 20B it therefore replaces that step's Total with
    ''' the same figure and adds it to PGR1, which that step does not do.
    ''' </summary>
    Public Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.ITEM("20B").Capturado) Then
                    If (.ITEM("20B").Cap1 <> 0) Then
                        .ITEM("20B").Total = .ITEM("20B").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .ITEM("20B").Total = 0
                    End If
                    .ITEM("PGR1").Total += .ITEM("20B").Total
                    .ITEM("20B").Exento = 0
                    .ITEM("20B").Gravado = .ITEM("20B").Total - .ITEM("20B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the pending vacation balance as Saldo days times SueldoDiario, fully taxable. It
    ''' writes Cap1, Cap2, Cap3 and the Total but leaves PGR1 alone.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mper As CLS_PERIODO = mPERIODO
                Dim mfi As CLS_FINIQUITO = mFINIQUITO
                Dim drs() As DataRow
                Dim Saldo As Double = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                ' A captured 20B keeps its Cap1 as the balance. Prestacion and Duracion stay zero,
                ' so Cap2 and Cap3 are cleared below.
                If .ITEM("20B").Capturado Then
                    ' Saldo keeps any fraction of Cap1: 2.5 stays 2.5.
                    Saldo = .ITEM("20B").Cap1
                Else
                    ' Only PagaVac equal to SI reads the balance table, using the first row for
                    ' the worker's key. With no row, or with any other flag, Saldo stays zero.
                    If (mfi.PagaVac = "SI") Then
                        drs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mfi.ClaveTrabajador & "'")
                        If (drs.Length > 0) Then
                            Saldo = drs(0).Item("SALDO")
                            Prestacion = drs(0).Item("PRESTACION")
                            Duracion = drs(0).Item("DURACION")
                            .ITEM("20B").Cap1 = Saldo
                            .ITEM("20B").Cap2 = Prestacion
                            .ITEM("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' These writes run on every path, so an uncaptured 20B without a balance row ends
                ' with Cap1, Cap2, Cap3 and Total all zero. Saldo 2.5 at SueldoDiario 400 gives
                ' 1000.
                .ITEM("20B").Cap1 = Saldo
                .ITEM("20B").Cap2 = Prestacion
                .ITEM("20B").Cap3 = Duracion
                .ITEM("20B").Total = Saldo * mtrab.SueldoDiario
                .ITEM("20B").Exento = 0
                .ITEM("20B").Gravado = .ITEM("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo. Captured Cap1 or Cap2 is an amount. Otherwise it is proportional from 1
    ''' January of the leave date's year, or from the hire date if that is later, up to the leave
    ''' date. Days absent and days of incapacity are not counted.
    ''' </summary>
    Public Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Trab As CLS_TRABAJADOR = mTRABAJADOR
                Dim p As CLS_PERIODO = mPERIODO
                Dim DiasUltimoAniversario As Integer
                Dim DiasTrabajados As Integer
                Dim FactorDiasProporc As Double
                Dim AguinProporc As Double
                Dim ImportAguinProp As Double
                Dim Exento As Double

                ' A captured 30 takes Cap1 as the amount, or Cap2 when Cap1 is zero; in that case
                ' Cap1 is not recomputed as days.
                If (.ITEM("30").Capturado) Then
                    If (.ITEM("30").Cap1 <> 0) Then
                        .ITEM("30").Total = .ITEM("30").Cap1
                    ElseIf (.ITEM("30").Cap2 <> 0) Then
                        .ITEM("30").Total = .ITEM("30").Cap2
                    Else
                        .ITEM("30").Total = 0
                    End If
                Else
                    ' Start of the span; a hire date on or after it replaces it.
                    Dim FechaUltimo As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso >= FechaUltimo Then
                        FechaUltimo = mFINIQUITO.FechaIngreso
                    End If
                    ' Both counts stay zero when their table is Nothing.
                    Dim DiasAusent As Integer = 0
                    Dim DiasInca As Integer = 0
                    Dim dt As DataTable = Trab.GetAusentismos
                    If dt IsNot Nothing Then
                        ' Absence types F, P, X and S inside the span count one day per row. Dates
                        ' use the #MM/dd/yyyy# literal form of DataTable expressions.
                        Dim Const43 As String = _
                            "(fecha_ausentismo>=#" & Format(FechaUltimo, "MM/dd/yyyy") & "#)" _
                        & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                        & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim drs() As DataRow = dt.Select(Const43)
                        DiasAusent = drs.Length
                    End If
                    If gdtINCAPACIDADES IsNot Nothing Then
                        ' Incapacity rows for this worker's key inside the span count one day
                        ' each. Here the dates are quoted strings in dd/MM/yyyy.
                        Dim Const43 As String = _
                            "(CLAVE_TRABAJADOR = '" & Trab.Clave & "') and (fecha>='" & Format(FechaUltimo, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        Dim drs() As DataRow = gdtINCAPACIDADES.Select(Const43)
                        DiasInca = drs.Length
                    End If
                    ' Inclusive span minus those days: 90 days with 2 absences gives 88.
                    ' PrestacionAguinaldo 15 then gives 15/365*88, about 3.616 days, which at
                    ' SueldoDiario 500 is about 1808.22.
                    DiasUltimoAniversario = DateDiff(DateInterval.Day, FechaUltimo, mFINIQUITO.FechaBaja) + 1
                    DiasUltimoAniversario -= (DiasAusent + DiasInca)
                    FactorDiasProporc = Trab.PrestacionAguinaldo / 365
                    DiasTrabajados = DiasUltimoAniversario
                    AguinProporc = FactorDiasProporc * DiasTrabajados
                    ImportAguinProp = AguinProporc * Trab.SueldoDiario
                    .ITEM("30").Cap1 = FactorDiasProporc * DiasTrabajados
                    .ITEM("30").Total = ImportAguinProp
                End If

                ' The yearly exemption is 30 days of UMA or minimum wage, less what EX30 has
                ' already exempted this year, floored at zero. A base of 100 gives 3000, and 1000
                ' already used leaves 2000. A Total of 1808.22 is then fully exempt, and one of
                ' 2500 splits into 2000 exempt and 500 taxable. This step does not add to PGR1.
                Exento = IIf(.ITEM("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Exento -= mANUALES("EX30").AcumuladoAnual
                Exento = IIf(Exento <= 0, 0, Exento)
                ' A Total exactly equal to a positive Exento is fully exempt.
                If (.ITEM("30").Total > Exento And Exento > 0) Then
                    .ITEM("EX30").Total = Exento
                    .ITEM("30").Exento = Exento
                    .ITEM("30").Gravado = .ITEM("30").Total - .ITEM("30").Exento
                ElseIf (.ITEM("30").Total <= Exento And Exento > 0) Then
                    .ITEM("EX30").Total = .ITEM("30").Total
                    .ITEM("30").Exento = .ITEM("30").Total
                    .ITEM("30").Gravado = .ITEM("30").Total - .ITEM("30").Exento
                ElseIf (Exento = 0) Then
                    .ITEM("EX30").Total = 0
                    .ITEM("30").Exento = 0
                    .ITEM("30").Gravado = .ITEM("30").Total - .ITEM("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity. When captured, Cap1 counts days at SueldoDiario, otherwise Cap2 is the
    ''' amount. When uncaptured, the settlement's amount, months and days are tried in that order
    ''' and Cap1 ends as the equivalent days: 15000 at SueldoDiario 500 gives Cap1 30, and 2 months
    ''' give 60 days and 30000. With all three zero, Cap1 and Total keep their incoming values, and
    ''' PGR1 is never touched.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If (.ITEM("32").Capturado) Then
                    If (.ITEM("32").Cap1 <> 0) Then
                        .ITEM("32").Total = .ITEM("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.ITEM("32").Cap2 <> 0) Then
                        .ITEM("32").Total = .ITEM("32").Cap2
                    Else
                        .ITEM("32").Total = 0
                    End If
                Else
                    If (mFINIQUITO.IndemnizacionMonto <> 0) Then
                        .ITEM("32").Cap1 = (mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario)
                        .ITEM("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        .ITEM("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .ITEM("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .ITEM("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .ITEM("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_32_GRATIFICACION_RETIRO_, applied to item 32A with the settlement's
    ''' Antiguedad amount, months and days. A month counts as 30 days, and PGR1 is not touched.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If (.ITEM("32A").Capturado) Then
                    If (.ITEM("32A").Cap1 <> 0) Then
                        .ITEM("32A").Total = .ITEM("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.ITEM("32A").Cap2 <> 0) Then
                        .ITEM("32A").Total = .ITEM("32A").Cap2
                    Else
                        .ITEM("32A").Total = 0
                    End If
                Else
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .ITEM("32A").Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        .ITEM("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.AntiguedadMeses <> 0) Then
                        .ITEM("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .ITEM("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        .ITEM("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .ITEM("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium with the daily wage capped at twice the base. AplicaUma equal to SI
    ''' selects UMA_Diario; anything else selects SalarioMinimoDf. PGR1 is not touched.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Valoruma2 As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If (.ITEM("33").Capturado) Then
                    If (.ITEM("33").Cap1 <> 0) Then
                        ' A captured Cap1 counts days at the lower of SueldoDiario and twice the
                        ' base. At exactly twice the base, both branches give the same amount.
                        If mTRABAJADOR.SueldoDiario > Valoruma2 * 2 Then
                            .ITEM("33").Total = .ITEM("33").Cap1 * (Valoruma2 * 2)
                        Else
                            .ITEM("33").Total = .ITEM("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf (.ITEM("33").Cap2 <> 0) Then
                        .ITEM("33").Total = .ITEM("33").Cap2
                    Else
                        .ITEM("33").Total = 0
                    End If
                Else
                    ' Uncaptured: capped wage times mFINIQUITO.PrimaAntiguedad times
                    ' mTRABAJADOR.Antiguedad. With base 100 and wage 300 the capped wage is 200,
                    ' so with 12 and 5 the Total is 200*12*5 = 12000. A wage of 150 gives 150*12*5
                    ' = 9000. Cap1 keeps PrimaAntiguedad.
                    If mTRABAJADOR.SueldoDiario > Valoruma2 * 2 Then
                        .ITEM("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .ITEM("33").Total = (Valoruma2 * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .ITEM("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .ITEM("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food vouchers for the settlement, rounded to whole units. The exempt part is capped and
    ''' written to EX49 as well as to the Exento of 45.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Per As CLS_PERIODO = mPERIODO
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim m As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ma As CLS_COLLECTION_CONCEPTOS = mAnuales
            ' Days paid for the per-day formula and caps, read from items that the day-count steps
            ' fill first.
            Dim DiasLaborados As Double = m.Item("DVIG").Total + m.Item("DVAC").Total + m.Item("DPEND").Total
            Dim Variable1 As Double
            Dim Minimo As Double = IIf(m.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Importe As Double
            Dim ImpTope As Double

            ' Default cap is the base times 30, rounded. A captured 45 keeps this cap for the
            ' exemption, but its Cap1 amount is not limited by it.
            ImpTope = Minimo * 30
            ImpTope = System.Math.Round(ImpTope, 0)

            If m.Item("45").Capturado Then
                Importe = m("45").Cap1
            Else
                ' Worker types starting with S pay ValesDespensaSc per day, with a cap of
                ' round(base*15.2). A base of 100 gives 1520, so 50 per day over 15 days gives
                ' 750, under the cap. Any other type pays ValesDespensaCp times the Totals of 01
                ' and 20, capped at 11 per day.
                If (Mid(Trab.TipoTrabajador.Trim(), 1, 1) = "S") Then
                    Variable1 = gPARAMS02.ValesDespensaSc
                    Importe = Variable1 * DiasLaborados
                    ImpTope = Minimo * 15.2
                    ImpTope = System.Math.Round(ImpTope, 0)
                Else
                    Variable1 = gPARAMS02.ValesDespensaCp
                    Importe = (m.Item("01").Total + m.Item("20").Total) * Variable1
                    ImpTope = 11 * DiasLaborados
                End If
                ' Uncaptured amounts above the cap are cut to it.
                Importe = IIf(Importe <= ImpTope, Importe, ImpTope)
            End If

            ' Rounds to a whole number, and only a fraction above 0.5 rounds up: 123.51 gives 124
            ' and 123.5 gives 123. Decimal.Truncate goes toward zero.
            If Importe - System.Convert.ToDouble(Decimal.Truncate(CDec(Importe))) > 0.5 Then
                Importe = System.Convert.ToDouble(Decimal.Add(Decimal.Truncate(CDec(Importe)), 1))
            Else
                Importe = System.Convert.ToDouble(Decimal.Truncate(CDec(Importe)))
            End If

            m.Item("45").Total = Importe
            ' The exempt part is the lesser of the rounded amount and the cap. Gravado is the
            ' remainder, which is zero when the amount is under the cap.
            ImpTope = IIf((Importe <= ImpTope), m.Item("45").Total, ImpTope)

            m.Item("EX49").Total = ImpTope
            m.Item("45").Exento = ImpTope
            m.Item("45").Gravado = m.Item("45").Total - m.Item("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 when captured, otherwise keeps the incoming Total. Either way the whole amount is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("70").Capturado Then .ITEM("70").Total = .ITEM("70").Cap1
                .ITEM("PGR1").Total += .ITEM("70").Total
                .ITEM("70").Exento = 0
                .ITEM("70").Gravado = .ITEM("70").Total - .ITEM("70").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the ISR step that ProcesarCalculoFiniquito calls. The work is done by
    ''' CalculaISRFiniquitoIncisoC, with AplicaPagoSubs passed through from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-projection ISR. Captured 51 or 51A wins and skips the calculation; a Cap1 of
    ''' zero leaves its Total as it was, which a settlement starts at zero. Otherwise the
    ''' taxable amount is projected to a month, taxed with table 113, and reduced by the table
    ''' 115 subsidy, and each result is scaled back to the days paid.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim dt As DataTable
            Dim LimInferior, CuotaFija, Excedente, SubsidioEmpleo As Double
            Dim LimInferior_, CuotaFija_, Excedente_, SubsidioEmpleo_ As Double
            Dim ISPT113, ISPT115, ISPT, Subsidio, ISPTNeto As Double
            Dim ISRYSubsidio As Double
            Dim Linea As Integer

            Dim mtmp As Double
            Dim mDiasAcumulados As Double
            Dim mAcumuladosPER As Double
            Dim mNuevoPer As Double

            ' With 51 captured, IMP1 and CRED are not recomputed, and only the captured IMP1
            ' override at the end can change IMP1.
            If C.Item("51").Capturado Then
                If C.Item("51").Cap1 <> 0 Then
                    C.Item("51").Total = C.Item("51").Cap1
                End If
            ElseIf C.Item("51A").Capturado Then
                If C.Item("51A").Cap1 <> 0 Then
                    C.Item("51A").Total = C.Item("51A").Cap1
                End If
            Else
                Dim DiasActulesentrada As Double, DiasAcumuladosentrada As Double, DiasAcumuladosEnsueldos As Double
                ' Days in this payment and days already paid this month; both feed the projection
                ' to a month of 30.4166 days.
                DiasActulesentrada = C.Item("DVIG").Total + C.Item("DVAC").Total + C.Item("DPEND").Total
                DiasAcumuladosentrada = A.Item("DVIG").AcumuladoMensual _
                            + A.Item("DPEND").AcumuladoMensual _
                            + A.Item("DVAC").AcumuladoMensual
                ' The first period of a month projects this payment alone: PGR1 3000 over 15 days
                ' gives 3000/15*30.4166, about 6083.32. With zero days the amount is used without
                ' projection.
                If P.IsMesInicio Then
                    If DiasActulesentrada > 0 Then
                        mAcumuladosPER = C.Item("PGR1").Total / DiasActulesentrada * 30.4166
                    Else
                        mAcumuladosPER = C.Item("PGR1").Total
                    End If
                Else
                    ' Later periods pool this payment with the month's accumulated PGR1 and days
                    ' before projecting.
                    If (DiasActulesentrada + DiasAcumuladosentrada) > 0 Then
                        mAcumuladosPER = (C.Item("PGR1").Total + A.Item("PGR1").AcumuladoMensual) / (DiasActulesentrada + DiasAcumuladosentrada) * 30.4166
                    Else
                        mAcumuladosPER = C.Item("PGR1").Total + A.Item("PGR1").AcumuladoMensual
                    End If
                End If
                ' A captured PGR1 in Cap1, Cap2 or Cap3 (the first nonzero) replaces Total and the
                ' projection. The new projection uses the current days only, even in a later
                ' period.
                If C.Item("PGR1").Cap1 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap1
                    mAcumuladosPER = IIf(DiasActulesentrada > 0, (C.Item("PGR1").Total / DiasActulesentrada) * 30.4166, C.Item("PGR1").Total)
                ElseIf C.Item("PGR1").Cap2 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap2
                    mAcumuladosPER = IIf(DiasActulesentrada > 0, C.Item("PGR1").Total / DiasActulesentrada * 30.4166, C.Item("PGR1").Total)
                ElseIf C.Item("PGR1").Cap3 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap3
                    mAcumuladosPER = IIf(DiasActulesentrada > 0, C.Item("PGR1").Total / DiasActulesentrada * 30.4166, C.Item("PGR1").Total)
                End If

                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mAcumuladosPER)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mAcumuladosPER)

                With Tabla113
                    LimInferior = .LimiteInferior
                    CuotaFija = .CuotaFija
                    Excedente = .Excedente / 100

                    ' Table 113 tax on the projection is (projection - lower limit) * rate + fixed
                    ' fee. For 6083.32 with limit 5000, rate 10% and fee 300 that is 408.33,
                    ' scaled back to 15 days as 408.33/30.4166*15, about 201.37.
                    ISPT113 = ((mAcumuladosPER - LimInferior) * Excedente) + CuotaFija
                    If P.IsMesInicio Then
                        If DiasActulesentrada > 0 Then
                            ISPT113 = ISPT113 / 30.4166 * DiasActulesentrada
                        End If
                        C.Item("IMP1").Total = ISPT113
                    Else
                        If (DiasActulesentrada + DiasAcumuladosentrada) > 0 Then
                            ISPT113 = ISPT113 / 30.4166 * (DiasActulesentrada + DiasAcumuladosentrada)
                        End If
                        ' Later periods scale to all days in the month and subtract the IMP1
                        ' already charged, so IMP1 holds only this payment's share and can go
                        ' negative.
                        C.Item("IMP1").Total = ISPT113 - A.Item("IMP1").AcumuladoMensual
                    End If
                End With

                ' The subsidy is table 115's fixed fee for the same projection, scaled and netted
                ' against accumulated CRED the same way. A captured CRED in Cap1, Cap2 or Cap3
                ' then replaces it.
                With Tabla115
                    SubsidioEmpleo = .CuotaFija
                    ISPT115 = SubsidioEmpleo
                    If P.IsMesInicio Then
                        If DiasActulesentrada > 0 Then ISPT115 = ISPT115 / 30.4166 * DiasActulesentrada
                        C.Item("CRED").Total = ISPT115
                    Else
                        If (DiasActulesentrada + DiasAcumuladosentrada) > 0 Then ISPT115 = ISPT115 / 30.4166 * (DiasActulesentrada + DiasAcumuladosentrada)
                        C.Item("CRED").Total = ISPT115 - A.Item("CRED").AcumuladoMensual
                    End If
                    If C.Item("CRED").Cap1 <> 0 Then
                        C.Item("CRED").Total = C.Item("CRED").Cap1
                    ElseIf C.Item("CRED").Cap2 <> 0 Then
                        C.Item("CRED").Total = C.Item("CRED").Cap2
                    ElseIf C.Item("CRED").Cap3 <> 0 Then
                        C.Item("CRED").Total = C.Item("CRED").Cap3
                    End If
                End With

                ' Net tax goes to 51 only when positive; otherwise 51 and 51A are both zero, so
                ' any refund comes only from the month-end branch.
                mtmp = C.Item("IMP1").Total - C.Item("CRED").Total
                If mtmp > 0 Then
                    C.Item("51").Total = mtmp
                    C.Item("51A").Total = 0
                Else
                    C.Item("51").Total = 0
                    C.Item("51A").Total = 0
                End If

                ' At month end, days paid this month are working, SEPD, pending and vacation days,
                ' minus absences and the absolute value of incapacity days. These are summed for
                ' both this payment and the month's accumulations.
                If P.IsMesFin Then
                    Dim mDiasPeriodoBase As Integer = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
                    Dim mDiasPagoPerxSubs As Double = 0
                    mDiasPagoPerxSubs += C.Item("DVIG").Total + C.Item("SEPD").Total + C.Item("DPEND").Total + C.Item("DVAC").Total
                    mDiasPagoPerxSubs -= C.Item("DAUS").Total + (IIf((C.Item("DINCAP").Total < 0), C.Item("DINCAP").Total * -1, C.Item("DINCAP").Total))
                    mDiasPagoPerxSubs += A.Item("DVIG").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual
                    mDiasPagoPerxSubs -= A.Item("DAUS").AcumuladoMensual + (IIf((A.Item("DINCAP").AcumuladoMensual < 0), A.Item("DINCAP").AcumuladoMensual * -1, A.Item("DINCAP").AcumuladoMensual))

                    ' Refund case: 800 gets the negative IMP1 as a positive amount. 51A gets the
                    ' subsidy per day of the calendar month times days paid, as a negative figure:
                    ' CRED 300, a 30-day month and 15 days give -150. With PERC at or below zero,
                    ' IMP1, CRED and 800 are zeroed, while 51A keeps its value.
                    If (mTRABAJADOR.Aplica_Dev_ISR And C.Item("IMP1").Total < 0) Then 'Devolver Impuesto 
                        'Cuando cruza Límite Inferior con salario menor que genera un excedente del subsidio al salario
                        C.Item("800").Total = C.Item("IMP1").Total * -1
                        C.Item("51").Total = 0
                        C.Item("51A").Total = (C.Item("CRED").Total / mDiasPeriodoBase) * mDiasPagoPerxSubs * -1
                        If C.Item("PERC").Total <= 0 Then
                            C.Item("IMP1").Total = 0
                            C.Item("CRED").Total = 0
                            C.Item("800").Total = 0
                        End If
                    ElseIf (mTRABAJADOR.Aplica_Dev_ISR = False And C.Item("IMP1").Total < 0) Then
                        C.Item("IMP1").Total = 0
                        C.Item("CRED").Total = 0
                        C.Item("51").Total = 0
                        C.Item("51A").Total = 0
                    End If
                End If
            End If
            ' A captured IMP1 overrides last, on every path; 51 and 51A are not recalculated from
            ' it.
            If C.Item("IMP1").Capturado Then
                If C.Item("IMP1").Cap1 <> 0 Then
                    C.Item("IMP1").Total = C.Item("IMP1").Cap1
                ElseIf C.Item("IMP1").Cap2 <> 0 Then
                    C.Item("IMP1").Total = C.Item("IMP1").Cap2
                ElseIf C.Item("IMP1").Cap3 <> 0 Then
                    C.Item("IMP1").Total = C.Item("IMP1").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR on the taxable aguinaldo (30) and vacation premium (21) under reglamento 86, each only
    ''' when its Reglamento is 86. Their sum goes to 51B, which is zero when neither applies.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim LI As Double            'Salario Proyectado
        Dim TotalSueldo As Double   'Sueldo proyectado más pago proporcional de aguinaldo
        Dim TotalSueldoVac As Double 'Sueldo proyectado más pago proporcional de prima vacacional
        Dim DiasPromedioMes As Integer
        Dim AguinProporcional As Double
        Dim ImporteSinExentoAgui As Double
        Dim VacProporcional As Double
        Dim ImporteSinExentoVac As Double
        Dim Factor As Double
        Dim ImporteISR As Double
        Dim ResultadoISRGaui As Double
        Dim ResultadoISRVac As Double

        'Impuestos para 30 días
        Dim mImpuesto30 As New CLS_IMPUESTOS

        'Impuestos para aguinaldo proyectado
        Dim mImpuestoVacacAgui As New CLS_IMPUESTOS

        'Impuestos para prima vacacional proyectada
        Dim mImpuestoVacacionesAgui As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                C = mCONCEPTOS
                ' Monthly salary is SueldoDiario times the days of the calendar month of the
                ' period start, taxed once as the baseline.
                DiasPromedioMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                LI = mTRABAJADOR.SueldoDiario * DiasPromedioMes
                mImpuesto30.CalculoReglamento113_(LI)
                If .Item("30").Reglamento = 86 Then
                    ImporteSinExentoAgui = .Item("30").Total - .Item("EX30").Total
                    ' The taxable part is spread to a month: 3650 / 365 * 30.4 = 304. Its ISR is
                    ' the tax on salary plus 304 minus the baseline. Dividing by 304 gives a rate
                    ' that is applied to the whole 3650, so a difference of 45.6 gives 0.15 and
                    ' 547.5.
                    AguinProporcional = ImporteSinExentoAgui / 365 * 30.4
                    TotalSueldo = LI + AguinProporcional
                    mImpuestoVacacAgui.CalculoReglamento113_(TotalSueldo)
                    ImporteISR = mImpuestoVacacAgui.ISPT - mImpuesto30.ISPT
                    If AguinProporcional <> 0 Then
                        Factor = ImporteISR / AguinProporcional
                        ResultadoISRGaui = ImporteSinExentoAgui * Factor
                    Else
                        ResultadoISRGaui = 0
                    End If
                Else
                    ResultadoISRGaui = 0
                End If

                ' Same calculation for item 21, using EX21.
                If .Item("21").Reglamento = 86 Then
                    ImporteSinExentoVac = .Item("21").Total - .Item("EX21").Total
                    VacProporcional = ImporteSinExentoVac / 365 * 30.4
                    TotalSueldoVac = LI + VacProporcional
                    mImpuestoVacacionesAgui.CalculoReglamento113_(TotalSueldoVac)
                    ImporteISR = mImpuestoVacacionesAgui.ISPT - mImpuesto30.ISPT
                    If VacProporcional <> 0 Then
                        Factor = ImporteISR / VacProporcional
                        ResultadoISRVac = ImporteSinExentoVac * Factor
                    Else
                        ResultadoISRVac = 0
                    End If
                Else
                    ResultadoISRVac = 0
                End If

                .Item("51B").Total = ResultadoISRGaui + ResultadoISRVac
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' ISR on PGR3 at the worker's average rate: the table 113 tax on a month's salary divided by
    ''' that salary. A salary of 15000 taxed 1500 gives 0.10, so PGR3 2000 gives 200 in 51C.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim DiasDelMes As Integer
        Dim ImporteS As Double
        Dim FactorISRnoagui As Double = 0
        Dim PGR3 As Double
        Dim ISRno_agui As Double

        Dim mImpuestoDelMesTrab As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                C = mCONCEPTOS

                DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ImporteS = mTRABAJADOR.SueldoDiario * DiasDelMes
                mImpuestoDelMesTrab.CalculoReglamento113_(ImporteS)

                ' With no positive tax the calculation is skipped, and 51C keeps its incoming
                ' Total.
                If mImpuestoDelMesTrab.ISPT > 0 Then
                    FactorISRnoagui = mImpuestoDelMesTrab.ISPT / ImporteS
                    PGR3 = .Item("PGR3").Total
                    ISRno_agui = PGR3 * FactorISRnoagui
                    .Item("51C").Total = ISRno_agui
                End If

                ' A captured 51C uses the first nonzero of Cap1, Cap2 and Cap3, or zero when all
                ' are zero.
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    ElseIf .Item("51C").Cap2 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap2
                    ElseIf .Item("51C").Cap3 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap3
                    Else
                        .Item("51C").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 58 is set, to Cap1 or to zero; otherwise Total is left as it came.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.ITEM("58").Capturado) Then
                    If (.ITEM("58").Cap1 <> 0) Then
                        .ITEM("58").Total = .ITEM("58").Cap1
                    Else
                        .ITEM("58").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 60 takes the first nonzero of Cap1, Cap2 and Cap3. With all three zero, or when
    ''' uncaptured, its Total is unchanged.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
                If (.ITEM("60").Capturado) Then
                    If .ITEM("60").Cap1 <> 0 Then
                        .ITEM("60").Total = .ITEM("60").Cap1
                    ElseIf (.ITEM("60").Cap2 <> 0) Then
                        .ITEM("60").Total = .ITEM("60").Cap2
                    ElseIf (.ITEM("60").Cap3 <> 0) Then
                        .ITEM("60").Total = .ITEM("60").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund return. The inner With takes precedence over the outer one, so every .ITEM here
    ''' refers to mCONCEPTOS.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mtrab As CLS_TRABAJADOR = mTRABAJADOR
                    Dim post As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim A As CLS_COLLECTION_CONCEPTOS = mACUMULADOS
                    Dim FondoAnual As Double
                    ' A nonzero Cap1 or any captured 71 takes Cap1, so a captured 71 with Cap1
                    ' zero pays zero. Cap2 and Cap3 are reached only when 71 is uncaptured and
                    ' Cap1 is zero.
                    If (.ITEM("71").Cap1 <> 0) Or (.ITEM("71").Capturado) Then
                        .ITEM("71").Total = .ITEM("71").Cap1
                    ElseIf .ITEM("71").Cap2 <> 0 Then
                        .ITEM("71").Total = .ITEM("71").Cap2
                    ElseIf .ITEM("71").Cap3 <> 0 Then
                        .ITEM("71").Total = .ITEM("71").Cap3
                    Else
                        ' Default: the year's accumulated 42 doubled, less 71, 44 and 44A already
                        ' paid this year, plus twice this payment's 54. For example, 6000 doubled
                        ' is 12000; less 2000 of 44 and 44A leaves 10000; a 54 of 250 adds 500 for
                        ' 10500, which is also written to EX44.
                        FondoAnual = mACUMULADOS.Item("42").AcumuladoAnual * 2
                        .ITEM("71").Total = FondoAnual - A.Item("71").AcumuladoAnual
                        .ITEM("71").Total -= A.Item("44").AcumuladoAnual + A.Item("44A").AcumuladoAnual
                        .ITEM("71").Total += (.ITEM("54").Total * 2)
                        mCONCEPTOS.Item("EX44").Total = .ITEM("71").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts this period's absence rows for the worker in gdtFALTAS. The count is skipped when
    ''' DiasTrabajados is not positive, and DAUS is then not written.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim post As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPeriodo As CLS_PERIODO = mPERIODO
                Dim di As Double
                Dim cantFalt As Integer = 0
                Dim Cantinc As Integer = 0

                If mtrab.DiasTrabajados > 0 Then

                    'Filtra las inasistencias
                    Dim CONSTG34 As String = _
                    "(cve146='" + mtrab.Clave.Trim + "') and (fha194>='" & Format(pPeriodo.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                    ' Types F, S and P are counted as absences; types O and R, in the second
                    ' query, are counted separately.
                    Dim drs() As DataRow = gdtFALTAS.Select(CONSTG34)
                    cantFalt = drs.Length
                    CONSTG34 = _
                        "(cve146='" + mtrab.Clave.Trim + "') and (fha194>='" & Format(pPeriodo.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                    drs = gdtFALTAS.Select(CONSTG34)
                    Cantinc = drs.Length

                    ' Each absence removes 0.1666 from DVIG and adds the same to DAUS. 2 absences
                    ' and 1 row of the other kind give DVIG - 0.3332 and DAUS 3.3332. DVIG is
                    ' lowered with -=, so this works on whatever earlier steps left there.
                    If (cantFalt >= 1) Then
                        di = cantFalt * 0.1666
                        .ITEM("DVIG").Total -= di
                        .ITEM("DAUS").Total = cantFalt + Cantinc + (di)
                    Else
                        .ITEM("DAUS").Total = cantFalt + Cantinc
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it after items 32,
    ''' 32A, 32B and 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net FINI = PERC - DEDU, only when the trimmed payment type is EFECTIVO in any letter case;
    ''' other types leave FINI unchanged.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tipo As String = UCase(mTRABAJADOR.TipoPago.Trim)
            If (Tipo = "EFECTIVO") Then
                With mCONCEPTOS
                    .ITEM("FINI").Total = .ITEM("PERC").Total - .ITEM("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same net as c_TOTA_FINI_NOMINA_EN_EFECTIVO_, for the TARJETA or CHEQUE payment types.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tipo As String = UCase(mTRABAJADOR.TipoPago.Trim)
            If (Tipo = "TARJETA" Or Tipo = "CHEQUE") Then
                With mCONCEPTOS
                    .ITEM("FINI").Total = .ITEM("PERC").Total - .ITEM("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The anniversary is built from its parts with New Date, so no culture is involved. A 29
    ''' February hire date becomes 28 February in a non-leap year.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' Month and day of hire are kept, while the year comes from the current date, not from the
        ' leave date.
        Dim mmes As Integer = FechaIngreso.Month
        Dim mdia As Integer = FechaIngreso.Day

        Dim training1 As Date
        If mmes = 2 And mdia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            training1 = New Date(Date.Now.Year, mmes, mdia - 1)
        Else
            training1 = New Date(Date.Now.Year, mmes, mdia)
        End If

        Dim Dias As Integer

        Dias = DateDiff(DateInterval.Day, training1, Date.Now)
        ' The current year's anniversary is returned from the anniversary itself onward.
        ' Before it, the previous year's date is returned.
        If Dias >= 0 Then
            Return training1
        End If

        ' Before this year's anniversary, the previous year's anniversary is returned, with the
        ' same 29 February adjustment checked against that year.
        If mmes = 2 And mdia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
            Return New Date(Date.Now.Year - 1, mmes, mdia - 1)
        Else
            Return New Date(Date.Now.Year - 1, mmes, mdia)
        End If
    End Function

    ''' <summary>
    ''' Runs the settlement steps for one worker in a fixed order: day counts, perceptions,
    ''' exemptions and totals, then ISR and the other deductions, then final totals. Many steps read
    ''' Totals written by earlier ones, so moving a call can change results without any error. An
    ''' exception that escapes a step ends the sequence at that point.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO, _
                                         ByVal LiqPrestamos As Boolean)
        Try

            'CALCULA NÚMERO DE DÍAS
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_DAUS_DIAS_AUSENTISMO_ lowers DVIG with -=, so it acts on the value left by the
            ' call above.
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CÁLCULO DE PERCEPCIONES
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overtime adds to PGR1 and writes EX10, EX17 and EX18; it runs after the day-count
            ' and salary steps.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The balance step comes before p_20B_VACACIONES_, which recomputes a captured 20B and
            ' adds it to PGR1.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Aguinaldo writes 30 and EX30, which the reglamento 86 step reads later.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after the indemnity and seniority steps so their Totals are in place.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Vouchers read DVIG, DVAC, DPEND and the 01 and 20 Totals, all written above.
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' These totals run after every perception step and before the ISR steps.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CÁLCULO DE DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' This class's d_51_ISPT_ override is not called in this sequence; this wrapper is
            ' called instead.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            ' Reglamento 86 writes 51B, and d_51B_AJUSTE_ISPT_ is called after it.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is totaled again after the deductions, along with DEDU, so the net steps below
            ' see the final figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
