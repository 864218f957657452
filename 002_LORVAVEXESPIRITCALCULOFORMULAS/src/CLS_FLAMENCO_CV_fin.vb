' Computes an employee's termination settlement: overtime, proportional and outstanding vacation,
' proportional year-end bonus, retirement payments, seniority premium, attendance premiums,
' savings-fund payouts, food vouchers and the income-tax deduction. Each concept method reads and
' writes entries of a shared concept collection keyed by code, such as "10", "EX10", "PGR1" or
' "EXEN". Many methods add into the running totals PGR1, PERC, EXEN and EX44 instead of assigning
' them, so a method's result depends on which methods ran before it. ProcesarCalculoFiniquito
' fixes that order: day counts first, then earnings, then totals, then deductions and tax, then
' the final totals. Every method traps its own exceptions and shows them in a message box, so a
' failing concept does not stop the rest of the run.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement variant of CLS_FLAMENCO_CV. It overrides overtime and the tax calculation and adds
''' the settlement-only concepts. Its Function members have no return value; every result lives in
''' the collections passed to them.
''' </summary>
Public Class CLS_FLAMENCO_CV_fin
    Inherits CLS_FLAMENCO_CV

    Public Sub New()

    End Sub

#Region "Percepciones"

#Region "Exentas, base para gratificacion retiro Ley Federal del Trabajo Art. 501"

#Region "Horas Extras"

    ''' <summary>
    ''' Splits overtime concepts 10, 17 and 18 into exempt and taxable parts. All three draw on one
    ''' exemption limit, so 17 and 18 only get what concepts before them left unused. Concept 11 is
    ''' taxed in full. The taxable halves are added to PGR1 and the exempt amounts to EXEN.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                ' A single multiplier scales the exemption limit for all three overtime concepts,
                ' and it is taken from concept 10's hours only.
                Dim mFactor As Integer

                ' Only these three are cleared. The 17, 18, EX17 and EX18 values stay as they
                ' stand when those concepts are not captured, and they still reach EXEN below.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Fewer than 9 captured hours gives factor 1, and 9 or more gives factor 2. With a
                ' minimum of 250 the limit is 250 × 5 × 1 = 1250, or 2500 with factor 2.
                mFactor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Hours are paid at double the hourly rate, with the day taken as 8 hours. A
                    ' daily salary of 400 gives 50 per hour, 100 at double, and 500 for 5 hours.
                    ' If both Cap1 and Cap2 are non-zero, neither rule applies and Total stays at
                    ' the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = ((mTrab.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    ' The Exento_UMA flag chooses which daily unit the limit is built on. The
                    ' low-salary test below always compares against the minimum wage.
                    Dim mSalMin As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExenHRs10 As Double = mSalMin * 5 * mFactor

                    ' A worker earning no more than the minimum wage has the whole amount exempt
                    ' and nothing added to PGR1.
                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the limit. A total of 500 has
                        ' a half of 250, which is within 1250, so 250 is exempt and 250 goes to
                        ' PGR1.
                        If (.Item("10").Total / 2) <= mExenHRs10 Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the limit, the limit itself is the exempt part. A
                            ' total of 3000 has a half of 1500, over 1250, so 1250 is exempt and
                            ' 1750 is taxable.
                            .Item("EX10").Total = mExenHRs10
                            .Item("PGR1").Total += .Item("10").Total - mExenHRs10
                            .Item("10").Exento = mExenHRs10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 is paid at triple the hourly rate (400 / 8 × 3 = 150 per hour) and is
                ' fully taxable.
                If .Item("11").Capturado Then
                    .Item("11").Total = ((mTrab.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 is priced per captured unit at twice the full daily salary, not the
                ' hourly rate.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTrab.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    Dim mSalMin As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExenHRs10 As Double = mSalMin * 5 * mFactor

                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test adds what EX10 already used. With a limit of 1250, EX10 of 1000
                        ' and a 17 total of 800, the check is 400 + 1000 > 1250, so the else
                        ' branch gives 17 an exemption of 250.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= mExenHRs10 Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exemption is the limit left after EX10. Everything above it,
                            ' including any part of the exempt half that did not fit, goes to
                            ' PGR1.
                            .Item("EX17").Total = mExenHRs10 - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mExenHRs10 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Concept 18 follows the same rules as 17. Its remaining limit is reduced by both
                ' EX10 and EX17.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTrab.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    Dim mSalMin As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExenHRs10 As Double = mSalMin * 5 * mFactor

                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mExenHRs10 Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' If EX10 and EX17 together already exceed the limit, this subtraction
                            ' is negative.
                            .Item("EX18").Total = mExenHRs10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mExenHRs10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' A negative remaining limit is floored to zero for the EX18 total only.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If

                ' EXEN is added to rather than reset, so exemptions that earlier concepts placed
                ' there are kept.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Vacaciones Prop"

    ''' <summary>
    ''' Proportional vacation pay for concept 20. A captured entry gives it as days (Cap1 × daily
    ''' salary) or as an amount (Cap2). Otherwise it is prorated from the last work anniversary to
    ''' the leaving date. In both cases the result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' Among captured values, a non-zero Cap1 wins over Cap2. A captured concept with both
            ' at zero pays nothing.
            If mCONCEPTOS.Item("20").Capturado Then
                If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("20").Cap2 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                Else
                    mCONCEPTOS.Item("20").Total = 0
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20").Total
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento

            Else
                ' fnUltimoAniversario works from today's date. If the worker's leaving date falls
                ' before that anniversary, the count starts one year earlier.
                Dim mFechaUltAniv As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mTRABAJADOR.FechaBaja < mFechaUltAniv Then
                    mFechaUltAniv = DateAdd(DateInterval.Year, -1, mFechaUltAniv)
                End If

                ' The day count includes both ends. An anniversary and a leaving date 145 days
                ' apart count 146 days.
                Dim mDiasAniv As Integer = DateDiff(DateInterval.Day, mFechaUltAniv, mFINIQUITO.FechaBaja) + 1
                ' The yearly vacation entitlement is spread evenly over 365 days. 12 days a year
                ' for 146 days gives 4.8 days, and at a daily salary of 500 that is 2400.
                Dim mDiasDecreVaca As Double = mTRABAJADOR.PrestacionVacaciones / 365
                Dim mVacaPropLab As Double = mDiasDecreVaca * mDiasAniv
                Dim mMontoVacaProp As Double = (mVacaPropLab * mTRABAJADOR.SueldoDiario)
                Dim mPriVaca As Double = (mMontoVacaProp + mCONCEPTOS.Item("20").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the computed fractional days, so the figure can be
                ' displayed next to the amount.
                mCONCEPTOS.Item("20").Cap1 = mVacaPropLab
                mCONCEPTOS.Item("20").Total = mMontoVacaProp
                mCONCEPTOS.Item("PGR1").Total += mMontoVacaProp
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Saldo de Vacaciones "

    ''' <summary>
    ''' Pays the outstanding vacation balance for concept 20B: a day count times the daily salary,
    ''' fully taxable. The days come from a captured Cap1 or, when the settlement says "SI" to
    ''' paying vacation, from the global vacation-balance table.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mFin As CLS_FINIQUITO = mFINIQUITO
                Dim mDias As Integer = 0
                Dim mDecPres As Integer = 0
                Dim mDUrac As Integer = 0

                ' A captured entry supplies only the days, so the entitlement and duration fields
                ' (Cap2, Cap3) end up as zero.
                If .Item("20B").Capturado Then
                    mDias = .Item("20B").Cap1
                Else
                    If mFin.PagaVac = "SI" Then
                        Dim mFila() As DataRow

                        ' Rows are filtered by the settlement's worker key, and only the first
                        ' matching row is used.
                        mFila = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFin.ClaveTrabajador & "'")
                        If mFila.Length > 0 Then
                            mDias = mFila(0).Item("SALDO")
                            mDecPres = mFila(0).Item("PRESTACION")
                            mDUrac = mFila(0).Item("DURACION")
                            .Item("20B").Cap1 = mDias
                            .Item("20B").Cap2 = mDecPres
                            .Item("20B").Cap3 = mDUrac
                        End If
                    End If
                End If

                ' These assignments run on every path. When nothing is captured and no balance row
                ' exists, all three fields become 0 and the total is 0.
                .Item("20B").Cap1 = mDias
                .Item("20B").Cap2 = mDecPres
                .Item("20B").Cap3 = mDUrac
                .Item("20B").Total = mDias * mTrab.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Aguinaldo "

    ''' <summary>
    ''' Year-end bonus for concept 30. A captured amount is used directly; otherwise it is prorated
    ''' over the worked days of the leaving year, minus absences and disability days. The exempt
    ''' part is limited by a yearly allowance of 30 daily units, less what the annual accumulations
    ''' already exempted.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO

                If .Item("30").Capturado Then
                    ' Both Cap1 and Cap2 are taken here as money amounts, not days.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The bonus period runs from January 1 of the year of the leaving date,
                    ' or from the hire date if that is later.
                    Dim mFechaIng As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    Dim mFecha As Date = mFINIQUITO.FechaIngreso


                    ' The empty Then branch keeps January 1 when the hire date is earlier;
                    ' otherwise the hire date becomes the start.
                    If mFecha < mFechaIng Then
                    Else
                        mFechaIng = mFINIQUITO.FechaIngreso
                    End If

                    Dim mAUsen As DataTable
                    Dim mTotAus As Integer = 0
                    Dim mCapAusTRAB As Integer = 0
                    Dim mSelect As String
                    Dim mFilas() As DataRow

                    ' Absences are counted by row: each matching record of type F, P, X or S takes
                    ' one day off the bonus days.
                    mAUsen = mTrab.GetAusentismos()
                    If mAUsen IsNot Nothing Then
                        ' Saco los permisos, los sindicales y las inasistencias sin goce de sueldo
                        mSelect = "(fecha_ausentismo>=#" & Format(mFechaIng, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','P','X','S'))"

                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order, whatever the current culture.
                        mFilas = mAUsen.Select(mSelect)
                        mCapAusTRAB = mFilas.Length
                    End If

                    Dim mIncapACT As Integer = 0

                    ' Disability records are counted one day per row in the global table for this
                    ' worker and period.
                    If gdtINCAPACIDADES IsNot Nothing Then
                        mSelect = "(CLAVE_TRABAJADOR = '" & mTrab.Clave & "') and " & _
                                          "(fecha>='" & Format(mFechaIng, "dd/MM/yyyy") & "' and " & _
                                          "fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                        mFilas = gdtINCAPACIDADES.Select(mSelect)
                        mIncapACT = mFilas.Length
                    End If
                    ' Worked days are counted inclusive of both ends. 200 calendar days with 3
                    ' absences and 2 disability days leave 195.
                    Dim mDiasAniv As Integer = DateDiff(DateInterval.Day, mFechaIng, mFINIQUITO.FechaBaja) + 1
                    mDiasAniv -= mCapAusTRAB + mIncapACT
                    Dim mDecMeAgui As Double = mTrab.PrestacionAguinaldo / 365
                    ' The days are held as an Integer. The fraction comes only from the
                    ' entitlement per day: 15 days a year gives 15 / 365 × 195 ≈ 8.01 days, or
                    ' about 4007 at a daily salary of 500.
                    Dim maguiProLab As Integer = mDiasAniv
                    Dim mMontoAgui As Double = mDecMeAgui * maguiProLab * mTrab.SueldoDiario
                    .Item("30").Cap1 = mDecMeAgui * maguiProLab
                    .Item("30").Total = mMontoAgui
                End If

                ' The yearly exemption is 30 daily units, either UMA or minimum wage as the
                ' concept's Exento_UMA flag selects.
                Dim mExeAgui As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' Exemption already taken this year (the annual EX30 accumulation) is subtracted,
                ' and the result is floored at zero. A limit of 3000 with 1000 already used leaves
                ' 2000.
                mExeAgui -= mANUALES.Item("EX30").AcumuladoAnual
                mExeAgui = IIf(mExeAgui <= 0, 0, mExeAgui)

                ' With 2000 left and a bonus of about 4007, 2000 is exempt and about 2007 is
                ' taxable.
                If .Item("30").Total > mExeAgui And mExeAgui > 0 Then
                    .Item("EX30").Total = mExeAgui
                    .Item("30").Exento = mExeAgui
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ' A bonus within the remaining allowance is exempt in full.
                ElseIf .Item("30").Total <= mExeAgui And mExeAgui > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mExeAgui = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "Account Payable"

    ''' <summary>
    ''' Retirement payment for concept 32. It is priced in days of a day rate: the integrated salary
    ''' when the settlement key is "F99", the daily salary otherwise. Captured values take
    ''' precedence. Otherwise the settlement's amount, months or days are tried in that order.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mDia As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            With mCONCEPTOS
                ' Captured precedence: Cap1 is days, Cap2 is an amount, and Cap3 replaces the day
                ' rate before the settlement's own figures are applied.
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mDia
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    ElseIf .Item("32").Cap3 <> 0 Then
                        mDia = .Item("32").Cap3
                        If mFINIQUITO.IndemnizacionMonto <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mDia
                            .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mDia
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                            .Item("32").Total = mFINIQUITO.IndeminizacionDias * mDia
                        End If
                    End If
                Else

                    ' When an amount is given, Cap1 gets its equivalent in days: 45000 / 500 = 90.
                    ' If the settlement has none of the three values, the concept is left as it
                    ' was.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mDia
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mDia
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mDia
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same precedence and pricing as concept 32, applied to concept 32A with the settlement's
    ''' seniority amount, months and days.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            ' The day rate is the integrated salary only for settlement key "F99".
            Dim mDia As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            With mCONCEPTOS
                ' As in concept 32: Cap1 is days, Cap2 is an amount, and Cap3 is a replacement day
                ' rate combined with the settlement's seniority figures.
                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mDia
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    ElseIf .Item("32A").Cap3 <> 0 Then
                        mDia = .Item("32A").Cap3
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mDia
                            .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mDia
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                            .Item("32A").Total = mFINIQUITO.AntiguedadDias * mDia
                        End If
                    End If
                Else

                    ' Amount first, then months at 30 days each, then days. With none of them set,
                    ' the concept keeps its previous values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mDia
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mDia
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = mFINIQUITO.AntiguedadDias * mDia
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium for concept 33. The total is the day rate × days of premium per year ×
    ''' years of seniority, with the day rate capped at twice the UMA or the minimum wage.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mDia As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            ' AplicaUma = "SI" selects UMA as the capping unit; any other value selects the
            ' minimum wage.
            Dim mTopePrimaAntiguedad As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The cap test uses the uncapped day rate, which under "F99" is the
                        ' integrated salary.
                        If mDia > mTopePrimaAntiguedad * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (mTopePrimaAntiguedad * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mDia
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    ' A captured Cap3 replaces the day rate and skips the cap entirely.
                    ElseIf .Item("33").Cap3 <> 0 Then
                        mDia = .Item("33").Cap3
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mDia * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                Else

                    ' With a unit of 100 the cap is 200. A day rate of 500 is cut to 200, so 12
                    ' days × 5 years gives 200 × 12 × 5 = 12000.
                    If mDia > mTopePrimaAntiguedad * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTopePrimaAntiguedad * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mDia * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

#Region "Premio de Puntualidad Asistencia"

    ''' <summary>
    ''' Punctuality premium for concept 40. A captured Cap1 is the amount. Otherwise the worker-type
    ''' code decides whether it is a percentage of concepts 01 + 05 or a fixed multiple of the
    ''' worked days. Whatever the result, it is added to PGR1 and PERC and is fully taxable.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                ' A captured amount is used as is, with no absence check.
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else

                    Dim mTopePremioPuntualidadAsistencia As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' For these worker types the premium is unconditional: with 01 = 3000, 05 =
                    ' 500 and a factor of 0.1 it is 350.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' For the second group, fewer than two absences in the period's cut-off
                        ' dates are allowed.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If

                    ' Types SA and SB need zero absences. They are paid 9.33 or 6.66 times the
                    ' DVIG day count, depending on whether the job key is "0605".
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then

                            If mTRABAJADOR.ClavePuesto.Trim = "0605" Then
                                .Item("40").Total = 9.33 * .Item("DVIG").Total
                            Else
                                .Item("40").Total = 6.66 * .Item("DVIG").Total
                            End If

                        End If
                    End If
                    ' Total is not cleared on the uncaptured path, so for a type matching no
                    ' group, or one that fails the absence test, the value already held by the
                    ' concept is what gets added.
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_FIN_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance premium for concept 41. It follows the same worker-type grouping as the
    ''' punctuality premium, but uses the attendance factors and also accepts Cap2 or Cap3 as a
    ''' direct amount.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' A captured entry always takes Cap1, even if that is zero. Cap2 and Cap3 are only
                ' read when the concept is not captured and Cap1 is zero.
                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                ElseIf .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                ElseIf .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else

                    Dim mTopePremioPuntualidadAsistencia As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The first group is paid 01 + 05 times PremioAsistenciaCp with no absence
                    ' check.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If
                    ' SA and SB use their own factor, PremioAsistenciaSp, on the same base, and
                    ' only with zero absences.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    ' As with concept 40, Total is not reset, so unmatched worker types carry
                    ' forward the concept's existing value.
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_FIN_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Liquidación Participación Empresa y Trabajador de Fondo de Ahorro"

    ''' <summary>
    ''' Worker's savings-fund payout for concept 44. It is the first non-zero captured value, or
    ''' else the saved balance "54" plus this period's contribution in concept 42. The payout is
    ''' fully exempt, and EX44 is set to that exemption.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                        .Total = 0
                    End If
                    ' Assigning EX44 here, rather than adding to it, resets that total. This is
                    ' why p_44A, which adds into it, must run afterwards.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' If there is no "54" balance, Total and Exento keep their earlier values, and
                    ' concept 42 is added on top of them.
                    If mSALDOS.Item("54") Is Nothing Then
                    Else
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

    ''' <summary>
    ''' Employer's savings-fund payout for concept 44A. It mirrors p_44, using balance "54A", and
    ''' adds its exemption into EX44 so that EX44 carries both payouts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' A 44 exemption of 1000 followed by a 44A exemption of 1000 leaves EX44 at
                    ' 2000.
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
                    If mSALDOS.Item("54A") Is Nothing Then
                    Else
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

#End Region

    ''' <summary>
    ''' Food vouchers for concept 45. The value is a captured amount or a monthly factor prorated
    ''' over the period's days. It is rounded to a whole number, and the exempt part is limited by a
    ''' monthly cap of 30 daily units checked against what this month already paid.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            ' The paid days are the sum of the DVIG, DIAS and DPEND day concepts.
            Dim mDIASTOTALES As Double = mCONCEPTO.Item("DVIG").Total + mCONCEPTO.Item("DIAS").Total + _
            mCONCEPTO.Item("DPEND").Total

            Dim mFAC As Double
            Dim mSALMIN As Double
            Dim mDiasMes As Integer
            Dim mTOPE As Double
            Dim mTotal As Double
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mAnuales

                mSALMIN = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is rounded to whole units. A daily unit of 103.74 gives 3112.2, which
                ' becomes 3112.
                mTOPE = mSALMIN * 30
                mTOPE = Math.Round(mTOPE, 0)
                If .Item("45").Capturado Then
                    mTotal = .Item("45").Cap1
                Else

                    ' Category "S" selects the Sc factor and any other value the Cc factor. A zero
                    ' factor leaves the amount at 0.
                    If mTRAB.CategoriaFactor = "S" Then
                        mFAC = gPARAMS02.ValesDespensaSc
                    Else
                        mFAC = gPARAMS02.ValesDespensaCc
                    End If

                    If mFAC <> 0 Then
                        ' The monthly factor is spread over the days of the month in which the
                        ' period starts. A factor of 1000 in a 30-day month for 12 days gives 400.
                        mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        mTotal = (mFAC / mDiasMes) * mDIASTOTALES
                    End If

                End If

                ' Only a fraction above .5 rounds up: 400.6 becomes 401, while 400.5 becomes 400.
                If mTotal - Decimal.Truncate(mTotal) > 0.5 Then
                    mTotal = Decimal.Truncate(mTotal) + Decimal.One
                Else
                    mTotal = Decimal.Truncate(mTotal)
                End If

                .Item("45").Total = mTotal
                ' With a cap of 3000, 2800 already paid this month and 400 now, the running total
                ' is 3200. Only 200 is exempt and 200 is taxable.
                Dim mAcum As Double = .Item("45").Total + mANUAL.Item("45").AcumuladoMensual
                ' While the month's running total stays within the limit, this payment is fully
                ' exempt. Once over it, the exempt part is what remains of the limit.
                Dim mExen As Double = IIf(mAcum <= mTOPE, .Item("45").Total, Math.Max(0, mTOPE - mANUAL.Item("45").AcumuladoMensual))
                ' The exempt part is recorded under EX49, not EX45.
                .Item("EX49").Total = mExen
                .Item("EXEN").Total = .Item("EX49").Total
                .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total
                .Item("45").Exento = mExen
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "Otras Percepciones Gravadas"

    ''' <summary>
    ''' Exchange-rate difference for concept 70. A captured Cap1 sets the amount; otherwise the
    ''' existing Total is used. Either way it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If

                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Settlement entry point for the income-tax deduction. It forwards all inputs, including the
    ''' settlement's flag for paying the subsidy, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal AplicaPagoSubs As Boolean)

        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Monthly-projected income tax for concept 51. A captured Cap1 is taken as the result.
    ''' Otherwise the taxable base is projected to a month, looked up in the tax table, and the tax
    ''' already withheld this month is subtracted. In the month's last period a negative result may
    ''' become a refund through concept 800.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodo1 As CLS_PERIODO = mPERIODO
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' A positive Cap1 is tax to withhold under 51. A negative Cap1 is stored under 51A
            ' instead.
            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                If mCONCEPTOS.Item("51").Cap1 > 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    mCONCEPTOS.Item("51A").Total = 0

                Else
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51").Cap1
                End If

            Else
                Dim mBaseMensual As Double

                Dim mInferior As Double
                Dim mCuota As Double
                Dim mTasa As Double
                Dim mISR As Double
                Dim mDias As Double
                Dim mTablaIMPUESTOS As CLS_TABLAS_IMPUESTOS
                Dim mDiasPeriodo_Fech_Hist As Double

                ' The month's historical day total is computed but not used by the steps below.
                mDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total
                mDiasPeriodo_Fech_Hist = mANUALES.Item("DVIG").AcumuladoMensual + _
                                          mANUALES.Item("DPEND").AcumuladoMensual + _
                                          mANUALES.Item("DIAS").AcumuladoMensual

                '********* CALCULO MENSUALIZACION ************
                If mPERIODO.IsMesInicio = True Then
                    mBaseMensual = mCONCEPTOS.Item("PGR1").Total
                Else
                    mBaseMensual = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' A captured PGR1 value replaces the taxable total, and the base becomes a monthly
                ' projection of it. For example, 5000 over 15 days gives 5000 / 15 × 30.4166 ≈
                ' 10139. If the day count is zero, the Double division yields infinity rather than
                ' an error.
                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    mBaseMensual = (mCONCEPTOS.Item("PGR1").Total / mDias) * 30.4166
                ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                    mBaseMensual = (mCONCEPTOS.Item("PGR1").Total / mDias) * 30.4166
                ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                    mBaseMensual = (mCONCEPTOS.Item("PGR1").Total / mDias) * 30.4166
                End If

                ' The table row is chosen by the monthly base. The tax is the excess over the
                ' lower limit at the row's rate, plus its fixed fee. With a base of 10000, a lower
                ' limit of 9000, a rate of 20% and a fee of 800, the tax is 1000.
                mTablaIMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseMensual)
                mInferior = mTablaIMPUESTOS.LimiteInferior
                mCuota = mTablaIMPUESTOS.CuotaFija
                mTasa = mTablaIMPUESTOS.Excedente / 100
                mISR = ((mBaseMensual - mInferior) * mTasa) + mCuota

                'Si esta en el mes de inicio se le pone el total al concepto de imp1 de lo contrario se hace la regularizacion con el mes de inicio indicado en el flujo de pagos

                If mPERIODO.IsMesInicio = True Then
                    mCONCEPTOS.Item("IMP1").Total = mISR
                Else
                    mCONCEPTOS.Item("IMP1").Total = mISR - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                Dim mImp1 As Double

                ' A negative IMP1 means more was withheld earlier in the month than is now due.
                ' Outside the last period it simply yields no deduction.
                mImp1 = mCONCEPTOS.Item("IMP1").Total

                If mImp1 > 0 Then
                    mCONCEPTOS.Item("51").Total = mImp1
                    mCONCEPTOS.Item("51A").Total = 0
                Else
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = 0
                End If

                ' The refund and subsidy adjustment is only made in the last period of the month.
                If mPERIODO.IsMesFin = True Then
                    Dim DIASmESnOMINA As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mBaseRegulariza As Double = 0
                    ' The day base is this period's paid days plus SEPD, minus absence days and
                    ' the absolute value of disability days. The same is then done for the month's
                    ' accumulations.
                    mBaseRegulariza += mCONCEPTOS.Item("DVIG").Total + _
                                     mCONCEPTOS.Item("SEPD").Total + _
                                     mCONCEPTOS.Item("DPEND").Total + _
                                     mCONCEPTOS.Item("DIAS").Total
                    mBaseRegulariza -= mCONCEPTOS.Item("DAUS").Total + _
                                     +IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total)

                    mBaseRegulariza += mANUALES.Item("DVIG").AcumuladoMensual + _
                                     mANUALES.Item("SEPD").AcumuladoMensual + _
                                     mANUALES.Item("DPEND").AcumuladoMensual + _
                                     mANUALES.Item("DIAS").AcumuladoMensual
                    mBaseRegulariza -= mANUALES.Item("DAUS").AcumuladoMensual + _
                                     +IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                    ' With refunds enabled, the excess withheld becomes concept 800. The CRED
                    ' credit is prorated over the day base and stored as a negative 51A: a credit
                    ' of 300 in a 30-day month over 30 days gives −300.
                    If (mTrab.Aplica_Dev_ISR = True And mCONCEPTOS.Item("IMP1").Total < 0) Then
                        mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                        mCONCEPTOS.Item("51").Total = 0

                        mCONCEPTOS.Item("51A").Total = ((mCONCEPTOS.Item("CRED").Total / DIASmESnOMINA) * mBaseRegulariza) * -1

                        ' A period with no earnings clears the tax, the credit and the refund.
                        If mCONCEPTOS.Item("PERC").Total <= 0 Then
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                            mCONCEPTOS.Item("800").Total = 0
                        End If
                    ElseIf (mTrab.Aplica_Dev_ISR = False And mCONCEPTOS.Item("IMP1").Total < 0) Then
                        ' Without refunds enabled, a negative result is simply cleared.
                        mCONCEPTOS.Item("IMP1").Total = 0
                        mCONCEPTOS.Item("CRED").Total = 0
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = 0
                    End If

                End If

            End If

            ' A captured IMP1 is applied last, so it overrides every computed value, although 51
            ' and 51A keep what was set above.
            If mCONCEPTOS.Item("IMP1").Capturado Then
                If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Wrapper that runs the shared exemption calculation for the indemnity concepts and shows any
    ''' error in a message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' In ProcesarCalculoFiniquito this runs after concepts 32, 32A, 32B and 33 have their
            ' totals.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the net settlement FINI to PERC minus DEDU, only for workers paid in cash.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The payment type is trimmed and compared case-insensitively, so "efectivo " matches.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same net computation as the cash variant, for workers paid by card or cheque.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Any payment type other than these two leaves FINI unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the most recent anniversary of the given date that is strictly before today. If this
    ''' year's anniversary is today or later, last year's is returned.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mTotal As Integer

        Dim mMES As Integer = FechaIngreso.Month
        Dim mDIA As Integer = FechaIngreso.Day

        Dim mFechaTxt As String


        ' A 29 February anniversary is moved to the 28th in a non-leap year, because parsing 29/2
        ' in such a year would throw.
        If mMES = 2 And mDIA = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mFechaTxt = (mDIA - 1).ToString & "/" & mMES.ToString & "/" & Date.Now.Year.ToString
            Else
                mFechaTxt = mDIA.ToString & "/" & mMES.ToString & "/" & Date.Now.Year.ToString
            End If
        Else
            mFechaTxt = mDIA.ToString & "/" & mMES.ToString & "/" & Date.Now.Year.ToString
        End If

        ' The text is day/month/year, and it is parsed in that fixed order whatever the current
        ' culture.
        Dim mFechaAny As Date = Date.ParseExact(mFechaTxt, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff counts whole days from the anniversary to now. A result of zero or less means
        ' the anniversary has not yet passed this year.
        mTotal = DateDiff(DateInterval.Day, mFechaAny, Date.Now)

        If mTotal > 0 Then
            Return mFechaAny
        Else
            ' The year before is checked for leap-year status on its own, with the same February
            ' rule.
            If mMES = 2 And mDIA = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    mFechaTxt = (mDIA - 1).ToString & "/" & mMES.ToString & "/" & (Date.Now.Year - 1).ToString
                Else
                    mFechaTxt = mDIA.ToString & "/" & mMES.ToString & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                mFechaTxt = mDIA.ToString & "/" & mMES.ToString & "/" & (Date.Now.Year - 1).ToString
            End If


            Return Date.ParseExact(mFechaTxt, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order. Day counts come first, because the
    ''' voucher and tax methods read DVIG, DIAS and DPEND. Earnings follow, then the PERC, EXEN and
    ''' PGR1 totals, then deductions and tax, then the final totals. Methods that add into shared
    ''' totals, such as EX10 then EX17 then EX18, or EX44 then 44A, depend on this order.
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

            'CALCULO DE DEVENGOS
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INICIO DE PERCEPCIONES
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overtime runs before vacation, the bonus and the premiums. All of them add to PGR1,
            ' and concept 17's exemption depends on EX10.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation and the vacation balance are computed before the proportional
            ' vacation premium that follows.
            p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The bonus is given the annual accumulations so its exemption can subtract what was
            ' already exempted this year.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' The indemnity exemptions run only after the retirement, indemnity and seniority
            ' totals exist.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' The worker payout must come before the employer payout: p_44 sets EX44 and p_44A
            ' adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Generic percepciones are applied after the named ones and before the adjustment and
            ' totalling steps.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'AJUSTE DE PERCEPCIONES
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Earnings are totalled here, before exemptions and taxable base, and totalled again
            ' at the end after deductions may have changed them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Balances and generic deductions are applied before tax, with the loan-settlement
            ' flag passed through.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax runs after the taxable base PGR1 has been totalled, using the settlement's own
            ' subsidy flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AJUSTE DE DEDUCCIONES
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings and deductions are totalled again so the net-pay steps that follow see the
            ' final figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The net-pay and percentage steps run last, over the final PERC and DEDU totals.
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
