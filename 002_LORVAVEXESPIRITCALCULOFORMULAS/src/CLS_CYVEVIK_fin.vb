' Computes the day counts, earnings, exemptions, deductions and net amount of a worker's
' settlement, and ProcesarCalculoFiniquito calls the steps in a fixed order against one shared
' concept collection keyed by code. Many steps use the Cap1, Cap2 and Cap3 inputs of their concept
' when it is marked Capturado, and otherwise derive the value from the worker, the period, the
' settlement record, the balances or the monthly and yearly accumulations. Several steps add into
' running totals such as PGR1, PGR2, EXEN and EX44 with +=, so each should run once per
' calculation. Later steps read what earlier ones wrote: p_20A_VacacionesProporcion seeds concept
' 21, c_EXENTOS_INDEMNIZACION_ splits the totals of 32, 32A and 33, d_53_VALES_DESPENSA_FIN copies
' 45, and d_51_ISPT_ProyectaSUBSMen_FIN reads the PGR1 that the earnings steps add to.
Imports System.Windows.Forms
Imports Procnasa
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement formulas built on CLS_CYVEVIK. Every method reads and writes concept entries by
''' key in the collections passed in, and Gravado is set as Total minus Exento throughout. Errors
''' are shown in a message box and swallowed, so the caller is not told that a step failed.
''' </summary>
Public Class CLS_CYVEVIK_fin
    Inherits CLS_CYVEVIK

    ''' <summary>
    ''' Dim at class level makes OPERACION a Private field of each instance.
    ''' </summary>
    Dim OPERACION As String


#Region "FINIQUITOS"

    ''' <summary>
    ''' Prices overtime concepts 10 (double rate by the hour), 11 (triple rate by the hour, all
    ''' taxed), 17 and 18 (double rate by the day). It splits 10, 17 and 18 into an exempt part
    ''' under one shared cap and a taxed part added to PGR1. The cap is used up in order: 17 gets
    ''' only what EX10 leaves of it, and 18 gets what EX10 and EX17 leave.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim salarioMinimo As Double
                Dim mTOPE As Double
                Dim DiasEmp As Integer
                Dim mSENAL As Integer

                ' Zeroes 10, 11 and EX10 so that a concept not captured in this call contributes
                ' nothing, and so that the cap tests for 17 and 18 see EX10 as zero when 10 was
                ' not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0

                .Item("EX10").Total = 0

                ' mSENAL doubles the cap when 10's Cap1 is 9 or more: Cap1 6 gives 1 and Cap1 10
                ' gives 2. It comes from concept 10 alone but also scales the caps used for 17 and
                ' 18.
                mSENAL = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then

                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The exempt cap is five minimum wages, or ten when mSENAL is 2; a minimum
                    ' wage of 200 with Cap1 6 gives 1000.
                    mTOPE = salarioMinimo * 5 * mSENAL

                    If Not .Item("10").Cap1 = 0 Then
                        ' Cap1 is hours paid at twice the hourly rate SueldoDiario / 8, so
                        ' SueldoDiario 400 and 6 hours give 50 * 2 * 6 = 600. When Cap1 is zero,
                        ' Cap2 is taken as the amount itself.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' At or below the minimum wage the whole of 10 is exempt and nothing reaches
                    ' PGR1.
                    If mTRABAJADOR.SueldoDiario <= salarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half of 10 is exempt up to mTOPE and the rest is taxed. A
                        ' total of 600 with mTOPE 1000 gives 300 exempt and 300 to PGR1. A total
                        ' of 2400 has a half of 1200, which is over the cap, so 1000 is exempt and
                        ' 1400 goes to PGR1.
                        If .Item("10").Total / 2 <= mTOPE Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mTOPE
                            .Item("PGR1").Total += (.Item("10").Total - mTOPE)
                            .Item("10").Exento = mTOPE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                If .Item("11").Capturado Then

                    ' Concept 11 pays three times SueldoDiario / 8 per hour in Cap1: 400 / 8 * 3 *
                    ' 4 = 600. All of it is taxed and added to PGR1, and unlike 10 it has no Cap2
                    ' fallback and no exemption.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1)
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0.0R
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                If .Item("17").Capturado Then

                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    mTOPE = salarioMinimo * 5 * mSENAL

                    If Not .Item("17").Cap1 = 0 Then
                        ' 17 and 18 pay twice the full daily wage per unit of Cap1 rather than per
                        ' hour, so SueldoDiario 400 and Cap1 2 give 1600.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If mTRABAJADOR.SueldoDiario <= salarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test adds half of 17 to what 10 already used of the cap. With mTOPE
                        ' 1000, EX10 300 and a 17 total of 1600, 800 + 300 is over 1000, so EX17
                        ' becomes 700 and 900 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mTOPE Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mTOPE - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mTOPE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                If .Item("18").Capturado Then

                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    mTOPE = salarioMinimo * 5 * mSENAL

                    If Not .Item("18").Cap1 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTRABAJADOR.SueldoDiario <= salarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 draws on the same cap after 10 and 17. EX17 is read at whatever Total
                        ' it holds, which is its earlier value when 17 was not captured in this
                        ' call.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mTOPE Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTOPE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mTOPE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If

                ' The three exempt amounts are added into EXEN with +=, so calling this method
                ' twice on the same collection counts them twice. EX17 and EX18 are included even
                ' when their concepts were not captured.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices Sunday premium concept 19 from the first nonzero of Cap3 (an amount), Cap2 or Cap1
    ''' (days, each paid SueldoDiario * gPARAMS02.PrimaDominical). It splits the premium into an
    ''' exempt part of at most one minimum wage per day and a taxed excess added to PGR1. Only the
    ''' Cap1 path checks the exclusion lists and the worker's rest days.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mSalarioMinimo As Double
                        Dim mVigencia As Double

                        mVigencia = .Item("DVIG").Total - .Item("DAUS").Total

                        ' The block runs when any Cap is nonzero or 19 is marked Capturado. When
                        ' only Capturado is set and all three Caps are zero, no branch below runs,
                        ' and EX19 keeps its earlier Total, which is still added to EXEN.
                        If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or Not .Item("19").Cap3 = 0 Or .Item("19").Capturado Then

                            If Not .Item("19").Cap3 = 0 Then
                                .Item("19").Total = .Item("19").Cap3
                                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' In the amount path the exempt cap is still the minimum wage
                                ' times Cap2, so Cap3 500 with Cap2 0 gives a cap of 0, an EX19 of
                                ' 0 and 500 added to PGR1.
                                If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("PGR1").Total += .Item("19").Total - (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("19").Exento = (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf Not .Item("19").Cap2 = 0 Then

                                ' Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With
                                ' a minimum wage of 200 the cap is 400, so all 200 is exempt.
                                .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap2) Then

                                    .Item("EX19").Total = (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))
                                    .Item("19").Exento = (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                Else

                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                End If

                            ElseIf Not .Item("19").Cap1 = 0 Then

                                ' A code that is a whole entry of these lists excludes the worker.
                                ' Leaving through Exit Function also skips the EXEN update below.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                                ' Spaces are removed from the list, and both the list and the code
                                ' are wrapped in commas. So "A1, B2" becomes ",A1,B2," and matches
                                ' the code B2 but not B. InStr returns a position, and any nonzero
                                ' position counts as True.
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                                ' A worker whose first or second rest day is DOMINGO gets no
                                ' premium from the Cap1 path.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap1) Then

                                    .Item("EX19").Total = (mSalarioMinimo * .Item("19").Cap1)
                                    .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap1))
                                    .Item("19").Exento = (mSalarioMinimo * .Item("19").Cap1)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                Else

                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                End If

                            End If

                        End If

                        ' EX19 is added to EXEN with +=, so a repeated call counts it twice.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills proportional vacation concept 20A and the day count DVAC, then may pass the days on to
    ''' concept 21. A captured 20A takes Cap1 days at SueldoDiario, or Cap2 as the amount. Otherwise
    ''' settlement key F09 takes days from a factor table by years of service, and any other key
    ''' accrues days since the last work anniversary. Exento is 0 in every branch, so 20A is fully
    ''' taxed here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS

                If .Item("20A").Capturado Then
                    If Not .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim VacacionesTrabajador As Double
                        Dim DiasProporcional As Integer
                        Dim VacTrab As Double
                        Dim mActual As Double
                        Dim mPrimaVaca As Double
                        Dim mFechaAnios As Date

                        VacacionesTrabajador = 0.0R
                        ' The anniversary from fnUltimoAniversario is moved back a year when the
                        ' leaving date falls before it, so the count starts from the anniversary
                        ' that precedes the leaving date rather than from one after it.
                        mFechaAnios = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < mFechaAnios Then
                            mFechaAnios = DateAdd(DateInterval.Year, -1, mFechaAnios)
                        End If

                        ' Both ends are counted: an anniversary of March 1 and a leaving date of
                        ' March 10 give 9 + 1 = 10 days.
                        DiasProporcional = DateDiff(DateInterval.Day, mFechaAnios, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Days accrue at PrestacionVacaciones / 365 per day. With 12 yearly days,
                        ' 73 days give 2.4 days, and at SueldoDiario 500 that is an amount of
                        ' 1200.
                        VacTrab = mTRABAJADOR.PrestacionVacaciones / 365
                        VacacionesTrabajador = VacacionesTrabajador
                        VacacionesTrabajador += (VacTrab * DiasProporcional)
                        mActual = VacacionesTrabajador * mTRABAJADOR.SueldoDiario
                        mPrimaVaca = (mActual + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the accrued days, which DVAC and the seeding of 21 below
                        ' read.
                        .Item("20A").Cap1 = VacacionesTrabajador
                        .Item("20A").Total = mActual
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing 21's Cap1 and Capturado makes the seeding block below copy
                        ' these accrued days into 21. The F09 and captured paths do not clear
                        ' them, so on those paths 21 is seeded only if it was already empty.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim mAniosAntiguedad As Integer
                        Dim mFactor As DataTable
                        Dim vCapturadoMes As Double
                        Dim mData As DataRow


                        ' Years of service are the inclusive day count divided by 365 as a whole
                        ' number, with a minimum of 1; a span of 1096 inclusive days gives 3.
                        mAniosAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mAniosAntiguedad = mAniosAntiguedad / 365
                        mAniosAntiguedad = Convert.ToInt32(Decimal.Truncate(mAniosAntiguedad))
                        mAniosAntiguedad = IIf(mAniosAntiguedad <= 0, 1, mAniosAntiguedad)

                        vCapturadoMes = 0

                        ' FactoresDiferentes is called with the company key, the fixed arguments
                        ' SAE and SA, and the years. Only the first row's VACACIONES_DIF is used,
                        ' and DBNull counts as 0. A Nothing result leaves 0 days, while a table
                        ' with no rows makes Rows(0) throw into the Catch before 20A is written.
                        mFactor = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosAntiguedad)

                        If Not mFactor Is Nothing Then
                            mData = mFactor.Rows(0)
                            vCapturadoMes = IIf(Not IsDBNull(mData("VACACIONES_DIF")), mData("VACACIONES_DIF"), 0)

                        End If
                        .Item("20A").Cap1 = vCapturadoMes
                        .Item("20A").Total = vCapturadoMes * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If
                End If

                ' DVAC receives 20A's Cap1. On the captured path that is the captured day count,
                ' which is 0 when only Cap2 was given.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' 21 is seeded only when its Cap3 and Cap1 are zero and it is not captured. It is
                ' then marked Capturado, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' path with these days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Chooses between two routines for concept 21. A captured 21, or one with a nonzero Cap3,
    ''' first gets mTRABAJADOR.f_pvaca in Cap2 and goes to p_21_PRIMA_VACACIONAL_CAPTURADA_;
    ''' anything else goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_. A 21 seeded by
    ''' p_20A_VacacionesProporcion is marked Capturado, so it takes the first route.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("21").Capturado = True Or Not .Item("21").Cap3 = 0 Then

                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                Else

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes year-end bonus concept 30 and its exemption. A captured 30 uses Cap1 days at
    ''' SueldoDiario, else Cap2, else 0. Settlement key F09 reads AGUINALDO_DIF days from the factor
    ''' table. Any other key accrues PrestacionAguinaldo / 365 days for each counted day of the
    ''' current calendar year. The exempt part is capped below, and the taxed part goes to PGR2
    ''' rather than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If Not .Item("30").Cap1 = 0 Then
                        .Item("30").Total = mTRABAJADOR.SueldoDiario * .Item("30").Cap1
                    Else
                        If Not .Item("30").Cap2 = 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0.0R
                        End If
                    End If
                Else
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then


                        Dim FechaNoVESA As Date
                        Dim AguinaldoTotal As Double
                        Dim DiasProporcional As Integer
                        Dim DeduccionDiasXAusentismo As Integer
                        Dim TablAusentismos As DataTable
                        Dim AguinaldoTrab As Double
                        Dim AguinaldoTrabDiario As Double
                        Dim mAguinaldoNavidad As Double
                        Dim drAusRets As DataRow()
                        Dim SelectAusRets As String
                        Dim mAguiMonto As Double
                        Dim QtyTotal As Integer

                        ' Start of the calendar year of the leaving date.
                        FechaNoVESA = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        AguinaldoTotal = 0.0R

                        ' A hire date on or after January 1 of the leaving year starts the count
                        ' at the hire date instead.
                        If mFINIQUITO.FechaIngreso >= FechaNoVESA Then
                            FechaNoVESA = mFINIQUITO.FechaIngreso
                        End If

                        TablAusentismos = mTRABAJADOR.GetAusentismos()

                        If Not TablAusentismos Is Nothing Then
                            ' Absences of type F, P, X or S dated inside the window, both ends
                            ' included, each remove one day. The dates enter the DataTable.Select
                            ' filter as #MM/dd/yyyy# literals. With no absence table, QtyTotal
                            ' stays 0.
                            SelectAusRets = "(fecha_ausentismo>=#" & Format(FechaNoVESA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            drAusRets = TablAusentismos.Select(SelectAusRets)
                            QtyTotal = drAusRets.Length
                        End If

                        DeduccionDiasXAusentismo = 0
                        ' The day count is the exclusive difference, reduced by the absences and
                        ' then given one day back for the inclusive end. January 1 to March 31 of
                        ' a non-leap year with 2 absences gives 89 - 2 + 1 = 88 days.
                        DiasProporcional = DateDiff(DateInterval.Day, FechaNoVESA, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                        DiasProporcional = DiasProporcional - QtyTotal

                        ' A leaving date before the start, as when the hire date is after the
                        ' leaving date, gives 0 days.
                        If mFINIQUITO.FechaBaja >= FechaNoVESA Then
                            DiasProporcional = DiasProporcional + 1
                        Else
                            DiasProporcional = 0
                        End If
                        ' At 15 bonus days a year, 88 days accrue 15 / 365 * 88, about 3.62 days,
                        ' which at SueldoDiario 400 comes to about 1446.58.
                        AguinaldoTrab = mTRABAJADOR.PrestacionAguinaldo / 365
                        AguinaldoTrabDiario = AguinaldoTrab
                        mAguinaldoNavidad = 0.0R
                        mAguinaldoNavidad = AguinaldoTrabDiario * DiasProporcional
                        mAguiMonto = mAguinaldoNavidad * mTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the accrued days, and the amount goes to Total.
                        .Item("30").Cap1 = (AguinaldoTrabDiario * DiasProporcional)
                        .Item("30").Total = mAguiMonto

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim mAniosAntiguedad As Integer
                        Dim mFactor As DataTable
                        Dim vCapturadoMes As Integer
                        Dim mData As DataRow

                        mAniosAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mAniosAntiguedad = mAniosAntiguedad / 365
                        mAniosAntiguedad = Convert.ToInt32(Decimal.Truncate(mAniosAntiguedad))
                        mAniosAntiguedad = IIf(mAniosAntiguedad <= 0, 1, mAniosAntiguedad)


                        vCapturadoMes = 0

                        ' Same factor table lookup as in p_20A_VacacionesProporcion, but reading
                        ' AGUINALDO_DIF into an Integer.
                        mFactor = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosAntiguedad)

                        If Not mFactor Is Nothing Then
                            mData = mFactor.Rows(0)
                            vCapturadoMes = IIf(Not IsDBNull(mData("AGUINALDO_DIF")), mData("AGUINALDO_DIF"), 0)

                        End If
                        .Item("30").Cap1 = vCapturadoMes
                        .Item("30").Total = vCapturadoMes * mTRABAJADOR.SueldoDiario

                    End If
                End If

                ' The exempt room is 30 minimum wages less the exempt bonus already accumulated in
                ' the year, floored at 0; the split applies to captured and computed totals alike.
                ' A minimum wage of 200 gives 6000, and with 2000 accumulated the room is 4000. A
                ' total of 5000 then splits into 4000 exempt and 1000 added to PGR2.
                Dim mSalMinDia As Double
                mSalMinDia = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mSalMinDia -= mANUALES.Item("EX30").AcumuladoAnual
                mSalMinDia = IIf(mSalMinDia < 0, 0, mSalMinDia)

                If .Item("30").Total > mSalMinDia Then
                    .Item("EX30").Total = mSalMinDia
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mSalMinDia
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the room the whole bonus is exempt and PGR2 receives 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 32. A captured 32 uses Cap1 days at SueldoDiario, else Cap2, else 0, except
    ''' under settlement key F05, where the captured Cap1 and Cap2 are not used. Otherwise the
    ''' settlement record supplies the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias. Under F05 the daily rate is 32's own Cap3 instead of
    ''' SueldoDiario. Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")

                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                Else

                    If Not mFINIQUITO.ClaveFiniquito = "F05" Then
                        ' A given amount becomes the total, and the days are derived from it: 6600
                        ' at SueldoDiario 300 gives Cap1 22. When all four settlement fields are
                        ' zero, 32 keeps whatever Cap1 and Total it had.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            '--11 DIAS POR CADA AÑO DE SERVICIO
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                            '--PERIODO DE TIEMPO FINIQUITADO
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            ' Days are IndemnizacionMeses * 30; 4 months at 300 a day give 120 days
                            ' and 36000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            ' Days given directly are paid at SueldoDiario, so 45 days at 300 give
                            ' 13500.
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                            '--PERIODO DE TIEMPO FINIQUITADO
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else

                        ' Under F05, Cap3 acts as the daily rate for every option. A Cap3 of zero
                        ' makes the day count derived from an amount come out as a non-finite
                        ' Double rather than raising an error.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            '--11 DIAS POR CADA AÑO DE SERVICIO
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                            '--PERIODO DE TIEMPO FINIQUITADO
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            ' 3 months at a Cap3 of 350 give 90 days and 31500.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                            '--PERIODO DE TIEMPO FINIQUITADO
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
    ''' Computes concept 32A. A captured 32A uses Cap1 days at SueldoDiario, else Cap2, else 0. When
    ''' not captured, the same day formula runs when the settlement key is F03, and runs again when
    ''' mTRABAJADOR.Antiguedad is 15 or more; the second run gives the same figure. When neither
    ''' applies, 32A keeps its earlier Total.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim mSmin As Double
                mSmin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If .Item("32A").Capturado Then

                    If Not .Item("32A").Cap1 = 0 Then
                        mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    Else
                        If Not .Item("32A").Cap2 = 0 Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        With mFINIQUITO
                            Dim mAntiguedadDias As Double
                            mAntiguedadDias = .AntiguedadDias
                            Dim mAntiguedadAnios As Double

                            mAntiguedadDias = mAntiguedadDias / 365

                            ' Settlement years are AntiguedadDias / 365. They are rounded up to
                            ' the next whole year when the fraction is 0.49 or more, and kept
                            ' fractional otherwise. 2000 days give about 5.48 years and stay that
                            ' way; 2010 days give about 5.51 and become 6.
                            If mAntiguedadDias - Convert.ToDouble(Decimal.Truncate(mAntiguedadDias)) >= 0.49 Then
                                mAntiguedadDias = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mAntiguedadDias), 1))
                            Else
                                mAntiguedadDias = .AntiguedadDias / 365
                            End If

                            ' Cap1 multiplies those years by mTRABAJADOR.Antiguedad * 365, so 6
                            ' years with Antiguedad 5.5 give 6 * 2007.5 = 12045. Total is that
                            ' times SueldoDiario.
                            mCONCEPTOS.Item("32A").Cap1 = mAntiguedadDias * (mTRABAJADOR.Antiguedad * 365)
                            mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                        End With
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        With mFINIQUITO
                            Dim mAntiguedadDias As Double
                            mAntiguedadDias = .AntiguedadDias
                            Dim mAntiguedadAnios As Double

                            mAntiguedadDias = mAntiguedadDias / 365

                            If mAntiguedadDias - Convert.ToDouble(Decimal.Truncate(mAntiguedadDias)) >= 0.49 Then
                                mAntiguedadDias = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mAntiguedadDias), 1))
                            Else
                                mAntiguedadDias = .AntiguedadDias / 365
                            End If

                            mCONCEPTOS.Item("32A").Cap1 = mAntiguedadDias * (mTRABAJADOR.Antiguedad * 365)
                            mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                        End With
                    End If

                End If

                ' 32A is booked as fully taxed for now. c_EXENTOS_INDEMNIZACION_ overwrites its
                ' Exento and Gravado once 32, 32A and 33 are known.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32B takes Cap1 as the amount when captured and otherwise keeps its Total. It is
    ''' booked as fully taxed, and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 33 on a daily base capped at twice gPARAMS02.SalarioMinimoZona. A captured
    ''' 33 pays Cap1 days on that base, else Cap2, else 0. When not captured, only settlement key
    ''' F03 computes it, as base * mFINIQUITO.PrimaAntiguedad * mFINIQUITO.Antiguedad, with the
    ''' years stored in Cap1. The exemption is left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim vAntiguedadF3 As Double
            Dim vFechaIngresoApp As Date
            Dim mTope As Double

            mTope = gPARAMS02.SalarioMinimoZona

            With mCONCEPTOS.Item("33")
                If .Capturado Then

                    ' SueldoDiario 500 against a cap of 400 with Cap1 10 gives 4000.
                    If Not .Cap1 = 0 Then
                        If mTRABAJADOR.SueldoDiario > mTope * 2 Then
                            .Total = (.Cap1 * (mTope * 2))
                        Else
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        vAntiguedadF3 = mFINIQUITO.Antiguedad

                        If mTRABAJADOR.SueldoDiario > mTope * 2 Then
                            .Cap1 = vAntiguedadF3
                            ' A SalarioMinimoZona of 200 caps the base at 400, so a SueldoDiario
                            ' of 500 is cut to 400. With PrimaAntiguedad 12 and 5 years, the total
                            ' is 400 * 12 * 5 = 24000.
                            .Total = (mTope * 2) * mFINIQUITO.PrimaAntiguedad * vAntiguedadF3
                        Else
                            .Cap1 = vAntiguedadF3
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * vAntiguedadF3
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Whatever 40B then holds, including an amount copied
    ''' in by p_41C_PREMIO_ASISTENCIA_CC_FIN_, is added to PGR1 on every call and booked as fully
    ''' taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 41A takes Cap2 when it is nonzero, else Cap1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then

                    If Not .Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' The same amount is mirrored into 53E, and only on the captured path.
                    .Item("53E").Total = .Item("41A").Total

                End If

                ' The 41A total is added to PGR1 on every call, captured or not, and booked as
                ' fully taxed.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' A captured 41C pays Cap1 days at SueldoDiario and copies the amount into 40B as fully taxed.
    ''' Only 41C's own total is added to PGR1 here; the copy in 40B reaches PGR1 only if
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs afterwards.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Settles fund concept 44 as a fully exempt amount and records it in EX44. A captured 44 takes
    ''' the first nonzero of Cap1, Cap2 and Cap3. Otherwise it is the balance under key 54 plus this
    ''' period's concept 42 total. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa
    ''' adds to it on its uncaptured path, so this method must run first for EX44 to hold both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")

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

                    ' When no balance 54 exists, Total and Exento start from their current values
                    ' before 42 is added, so a second call adds 42 again.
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

    ''' <summary>
    ''' Settles concept 44A the same way as p_44_LiquidacionFondoAhorroTrabajador settles 44, using
    ''' balance 54A and again adding concept 42. Its captured path assigns EX44 and so replaces the
    ''' amount p_44_LiquidacionFondoAhorroTrabajador recorded there.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")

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

                    ' On this path EX44 is added to rather than replaced, so it ends as the sum of
                    ' both funds' exempt amounts.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes food voucher concept 45. Its exempt share is booked in EX49 and EXEN, and its taxed
    ''' excess in PGR1. The amount is the captured Cap1, or SueldoDiario * days * a rate chosen by
    ''' worker type. The exempt cap is one minimum wage per counted day, checked against the month's
    ''' accumulated 45.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim DiasTrabajados As Double
                        Dim DiasTrabVigMesAnterior As Double = 0
                        Dim DiasTrabVigMesActual As Double = 0

                        Dim EmpNominas As Integer
                        Dim DiasTrabPersonal As Integer
                        Dim TotalGravados As Double
                        Dim TotalExentos As Double
                        Dim QtyValesDespensa As Double
                        Dim SalMinZona As Double
                        Dim TopeMensual As Double
                        Dim MontoValesDespensa As Double
                        Dim PorcentajeAportar As Double
                        Dim mMONTO As Double

                        DiasTrabVigMesAnterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        DiasTrabVigMesActual = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        DiasTrabajados = DiasTrabVigMesAnterior + DiasTrabVigMesActual

                        'PAGO X QUINCENA
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            ' The pay days come from DNOM whenever it is nonzero, and from DVIG
                            ' only when DNOM is zero; with both zero they stay 0. DiasTrabPersonal
                            ' then adds SEPD and DPEND to them.
                            EmpNominas = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            EmpNominas = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            EmpNominas = .Item("DNOM").Total
                        End If

                        'TRABAJADOR PERSONAL
                        DiasTrabPersonal = EmpNominas + .Item("SEPD").Total + .Item("DPEND").Total
                        SalMinZona = gPARAMS02.SalarioMinimoZona
                        ' TopeMensual / 30 * DiasTrabPersonal reduces to one SalarioMinimoZona per
                        ' counted day, so 200 over 15 days gives 3000.
                        TopeMensual = SalMinZona * 30
                        'SE CALCULA
                        TopeMensual = TopeMensual / 30 * DiasTrabPersonal

                        '45
                        MontoValesDespensa = 0
                        ' 45 is zeroed first, so a failure further down leaves it at 0 rather than
                        ' at an earlier amount.
                        .Item("45").Total = MontoValesDespensa

                        If .Item("45").Capturado Then

                            MontoValesDespensa = .Item("45").Cap1

                        Else

                            ' Worker types that start with S use gPARAMS02.ValesDespensaSp, and
                            ' all others use ValesDespensaCp. SueldoDiario 400 over 15 days at 0.1
                            ' gives 600.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcentajeAportar = gPARAMS02.ValesDespensaSp
                            Else
                                PorcentajeAportar = gPARAMS02.ValesDespensaCp
                            End If

                            'MONTO DEL DESCUENTO
                            MontoValesDespensa = mTRABAJADOR.SueldoDiario * DiasTrabPersonal * PorcentajeAportar

                        End If
                        .Item("45").Total = MontoValesDespensa

                        '49 DEDUCCION

                        If MontoValesDespensa <> 0 And .Item("45").Cap2 = 0 Then

                            If TopeMensual > 0 Then
                                'SE VALIDA TOPE MENSUAL previo MONTO
                                If MontoValesDespensa + mANUALES.Item("45").AcumuladoMensual > TopeMensual Then
                                    MontoValesDespensa = TopeMensual
                                End If
                            End If


                            If MontoValesDespensa - Convert.ToDouble(Decimal.Truncate(MontoValesDespensa)) > 0.5 Then
                                MontoValesDespensa = Convert.ToDouble(Decimal.Add(Decimal.Truncate(MontoValesDespensa), 1))
                            Else
                                MontoValesDespensa = Convert.ToDouble(Decimal.Truncate(MontoValesDespensa))
                            End If

                            ' The exempt part is the full 45 amount while 45 plus this month's
                            ' accumulated 45 fits under the cap; otherwise it is what the accumulated
                            ' 45 leaves of the cap, never below zero.
                            ' With a cap of 3000, 450 now and 2000 accumulated, 450 is exempt.
                            mMONTO = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= TopeMensual, .Item("45").Total, Math.Max(0, TopeMensual - mANUALES.Item("45").AcumuladoMensual))

                            ' EX49 and 49's Exento take the exempt amount. EXEN and PGR1 are
                            ' increased with +=, and PGR1 gains 45's total less the exempt part.
                            ' The booking is skipped when the amount is zero or 45's Cap2 is
                            ' nonzero.
                            .Item("EX49").Total = mMONTO
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("49").Exento = mMONTO
                            ' 49's Gravado is taken against 49's own Total, which this method does
                            ' not set.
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
    ''' Computes concept 45A, fully taxed and added to PGR1. Only a captured 45A gets an amount:
    ''' Cap2 as given, or Cap1 treated as a monthly amount that is prorated over the period's paid
    ''' days and capped at 30 minimum wages. When not captured, it stays at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DiasSueldoConceptos As Double
                        Dim DiasSueldoAcumulados As Double
                        Dim DiasSueldoTotales As Double
                        Dim vMes As Double
                        Dim mSalarioMinimo As Double
                        Dim vTope As Double

                        .Item("45A").Total = 0

                        mTRABAJADOR.LoadKardexBasico()

                        vMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        'CONCEPTOS
                        'VIGENTE + VACACIONES + SEPTIMO DIA + PD
                        DiasSueldoConceptos = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        'signo menos a ausentismos
                        DiasSueldoConceptos = DiasSueldoConceptos - .Item("DAUS").Total

                        ' Paid days are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO. For
                        ' example, 12 + 3 + 0 + 0 - 1 + 1 gives 15.
                        DiasSueldoConceptos = DiasSueldoConceptos + .Item("DIASO").Total

                        'ACUMULADOS
                        'VIGENTE + VACACIONES + SEPTIMO DIA + PD
                        DiasSueldoAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                        'signo menos a ausentismos
                        DiasSueldoAcumulados = DiasSueldoAcumulados - mANUALES.Item("DAUS").AcumuladoMensual

                        'DIAS ASUELDO OCATIONAL
                        DiasSueldoAcumulados = DiasSueldoAcumulados + mANUALES.Item("DIASO").AcumuladoMensual

                        DiasSueldoTotales = DiasSueldoConceptos + DiasSueldoAcumulados

                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is 30 minimum wages rounded to a whole amount: 207.44 gives
                        ' 6223.2, which rounds to 6223.
                        vTope = mSalarioMinimo * 30

                        vTope = Math.Round(vTope, 0)

                        If .Item("45A").Capturado Then

                            If Not .Item("45A").Cap2 = 0 Then
                                .Item("45A").Total = .Item("45A").Cap2
                            Else
                                ' Cap1 3000 over 15 paid days gives 1500. Only this prorated path
                                ' is capped, not a Cap2 amount.
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasSueldoConceptos

                                If (.Item("45A").Total > vTope) Then
                                    .Item("45A").Total = vTope
                                End If
                            End If

                        Else

                        End If

                        ' The amount is added with +=, so each call adds 45A to PGR1 again.
                        ' Because 45A was zeroed at the start, an uncaptured concept adds nothing.
                        .Item("PGR1").Total += .Item("45A").Total
                        .Item("45A").Exento = 0
                        .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Y takes Cap1 when captured, else the balance under key 64 when one exists, else
    ''' keeps its Total. No exempt or taxed split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")

                If .Capturado Then
                    .Total = .Cap1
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
    ''' Concept 49Z is set only when captured, from Cap1; otherwise it is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")

                If .Capturado Then .Total = .Cap1


            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Projects the month's tax on taxable earnings PGR1 and nets a subsidy against it. The tax
    ''' comes from the bracket row returned by GetTablaImpuestos113, and the subsidy from the row
    ''' returned by GetTablaImpuestos115; each is reduced by what was already booked in the month. A
    ''' positive net goes to 51, while a net of zero or less, prorated over the paid days, goes to
    ''' 51A. Captured IMP1, CRED, 51 or 51A override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim GravadoMensual As Double
        Dim TablImpDig1 As CLS_TABLAS_IMPUESTOS
        Dim TablImpDig2 As CLS_TABLAS_IMPUESTOS
        Dim SaldoACta As Double
        Dim SubsidioEntregado As Double
        Dim MontoISPT As Double
        Dim mGratifExento As Double
        Dim TablSubsidio As CLS_TABLAS_IMPUESTOS
        Dim mDias As Integer
        Dim mDiasPagados As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        mDias = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1

                        ' The paid days DVIG + DVAC + SEPD + DPEND are used only to prorate a net
                        ' of zero or less into 51A.
                        mDiasPagados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        If mDias <= 0 Then
                            mDias = 1
                        End If

                        'DEDUCCION DE DIAS RETENIDOS PARA PERCEPCION
                        If .Item("PGR1").Capturado Then
                            ' A captured PGR1 replaces the period's taxable amount and is used
                            ' alone as the monthly base, without the month's accumulated PGR1.
                            ' Otherwise the base adds the period's PGR1 to what the month has
                            ' accumulated.
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            GravadoMensual = .Item("PGR1").Total
                        Else
                            GravadoMensual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        'SE QUITA APLICACION DE PORCENTAJE PUES LA TABLA REQUIERE EL SUELDO TOTAL PARA HACER EL CALCULO
                        TablImpDig1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoMensual)
                        TablImpDig2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoMensual)
                        TablSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoMensual)

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Dim mLimInfIsp As Double
                            Dim mCuotafijaIsp As Double
                            Dim mTasaIsp As Double
                            Dim mMontoRetIsp As Double
                            mLimInfIsp = TablImpDig1.LimiteInferior
                            mCuotafijaIsp = TablImpDig1.CuotaFija
                            mTasaIsp = TablImpDig1.Excedente / 100
                            mMontoRetIsp = ((GravadoMensual - mLimInfIsp) * mTasaIsp) + mCuotafijaIsp
                            ' Bracket tax is (base - LimiteInferior) * Excedente% + CuotaFija,
                            ' less the month's accumulated IMP1. A base of 10000 with a limit of
                            ' 7000, a rate of 10 and a fee of 500 gives 800; with 300 already
                            ' withheld, IMP1 is 500.
                            .Item("IMP1").Total = mMontoRetIsp - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            Dim mTopeCorpSub As Double
                            ' The subsidy is the CuotaFija column of the row GetTablaImpuestos115
                            ' returns for the same base, less the month's accumulated CRED.
                            mTopeCorpSub = TablSubsidio.CuotaFija
                            .Item("CRED").Total = mTopeCorpSub - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        Dim mSubsidioEntregado As Double
                        mSubsidioEntregado = (.Item("IMP1").Total - .Item("CRED").Total)


                        ' A net of 500 goes to 51, with 51A set to zero. A net of -60 with 15 paid
                        ' days gives 51 zero and 51A -60 / 30 * 15 = -30.
                        If mSubsidioEntregado > 0 Then

                            .Item("51").Total = mSubsidioEntregado
                            .Item("51A").Total = 0

                        Else

                            .Item("51").Total = 0
                            mSubsidioEntregado = (mSubsidioEntregado / 30) * mDiasPagados
                            .Item("51A").Total = mSubsidioEntregado
                        End If

                        ' Captured 51 and 51A override the split. 51A is checked last, so when
                        ' both are captured, 51A keeps its Cap1 and 51 ends at 0.
                        If .Item("51").Capturado Then
                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0
                        End If

                        If .Item("51A").Capturado Then
                            .Item("51A").Total = .Item("51A").Cap1
                            .Item("51").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 takes Cap1 when captured. Otherwise it mirrors 45's total, with a negative 45
    ''' giving 0, so it reflects 45 only when it runs after the step that prices 45.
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
    ''' Computes concept 54B from the first nonzero Cap when captured. Otherwise it uses balances 54
    ''' and 54A plus twice this period's 42, less the year's accumulated 54B. The formula runs only
    ''' when balance 54 exists, and it then also reads balance 54A.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim oro As Double
            Dim mItem As CLS_CONCEPTO

            oro = mANUALES.Item("54B").AcumuladoAnual
            mItem = mCONCEPTOS.Item("54B")

            With mCONCEPTOS

                If mItem.Capturado Then

                    If Not mItem.Cap1 = 0 Then
                        mItem.Total = mItem.Cap1
                    Else
                        If Not mItem.Cap2 = 0 Then
                            mItem.Total = mItem.Cap2
                        Else
                            If Not mItem.Cap3 = 0 Then
                                mItem.Total = mItem.Cap3
                            Else
                                mItem.Total = 0
                            End If
                        End If
                    End If

                Else

                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Balances of 1000 and 1000, a 42 of 200 and 300 already accumulated give
                        ' 1000 + 1000 + 400 - 300 = 2100.
                        mItem.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + .Item("42").Total * 2 - oro
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 58 is reset to 0, then takes Cap1 when captured. When not captured, it is charged
    ''' only when DVIG is nonzero and CategoriaFactor is S: the fixed gPARAMS02.CuotaSindicalMonto
    ''' when that is nonzero, otherwise 3% of SueldoDiario over DVIG + DPEND - DAUS days. Other
    ''' workers are left at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DVigente As Double
                        Dim mDVigente As Double
                        Dim mTRABAJADOREventual As Double
                        Dim SalMinZona As Double

                        SalMinZona = gPARAMS02.SalarioMinimoZona

                        .Item("58").Total = 0

                        If .Item("58").Capturado Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            If Not .Item("DVIG").Total = 0 Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 Then
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                    DVigente = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                                    ' SueldoDiario 400 with 15 DVIG days, 0 DPEND and 1 DAUS gives
                                    ' 400 * 0.03 * 14 = 168.
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * DVigente
                                End If
                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 58A applies only to company keys 009 and 012, category S and at least one DNOM day.
    ''' When captured it takes Cap1. Otherwise it tops the month up to 69: with 40 already charged
    ''' it is 29, and once 69 is reached, Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            ' Inside the nested With blocks, the unqualified members refer to the
                            ' innermost one, mTRABAJADOR, so the company and category tests read
                            ' the worker.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                                'TRABAJADOR SINDICALIZADO Y SI ES FONACOT SE CONTINUA DESCUENTO DESDE LA PRIMERA QUINCENA
                                'independientemente del dia de ingreso 
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                    If mCONCEPTOS.Item("58A").Capturado Then

                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1

                                    Else

                                        'EVALUA MONTO DE ACUMULADOS PARA NO SOBREPASAR MONTO
                                        If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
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
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_, applied to concept 58B with a monthly ceiling of
    ''' 5; with 3 already charged, the charge is 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                                'TRABAJADOR SINDICALIZADO Y SI ES FONACOT SE CONTINUA DESCUENTO DESDE LA PRIMERA QUINCENA
                                'independientemente del dia de ingreso 
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                    If mCONCEPTOS.Item("58B").Capturado Then

                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1

                                    Else

                                        'EVALUA MONTO DE ACUMULADOS PARA NO SOBREPASAR MONTO
                                        If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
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
    ''' Charges 66 only when concept 56 is nonzero, and sets 66 to 0 otherwise.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            If Not mCONCEPTOS.Item("56").Total = 0 Then

                                If mCONCEPTOS.Item("66").Capturado Then

                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1

                                Else

                                    ' The innermost With is mANUALES, so
                                    ' .Item("66").AcumuladoBimestral reads the accumulated
                                    ' collection. The charge is gPARAMS02.PolizaSeguroInfonavit
                                    ' less that accumulation, or 0 once the accumulation reaches
                                    ' it; a policy of 15 with 10 accumulated gives 5.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If

                                End If

                            Else

                                mCONCEPTOS.Item("66").Total = 0

                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try


    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mTablaAusentismos As DataTable
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        Dim QtyIncap As Integer
                        Dim QtyIncapMater As Integer
                        Dim QtyIncapacidades As Integer
                        Dim mParams02 As CLS_PARAMS_02
                        Dim SelectIncapRet As String
                        Dim drIncapRets As DataRow()

                        QtyIncap = 0
                        QtyIncapMater = 0
                        QtyIncapacidades = 0

                        'TIPO CORTE ASISTENCIA
                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else

                            ' A TipoCorteIncapacidades of A selects the period's cut-off dates,
                            ' and any other value selects its calendar dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If

                            'INCAPACIDADES 
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                ' A last movement that falls inside the window moves the window's
                                ' start to that date, so rows before it are not counted.
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            mTablaAusentismos = mTRABAJADOR.GetAusentismos()

                            If Not mTablaAusentismos Is Nothing Then
                                SelectIncapRet = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                drIncapRets = mTablaAusentismos.Select(SelectIncapRet)
                                QtyIncapacidades = drIncapRets.Length
                            End If

                            ' With no absence table, the count stays 0.
                            .Item("DINCAP").Total = QtyIncapacidades

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets DIASF from Cap1 when captured. Otherwise, and only when gPARAMS02.PagoVigencia is NO,
    ''' it counts the rows of the shared table gdtFALTAS whose cve146 equals the worker's trimmed
    ''' key, and stores the count in both Cap1 and Total. With any other PagoVigencia, DIASF is left
    ''' as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mTablaAusentismos As DataTable
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        Dim QtyFaltas As Integer
                        Dim mParams02 As CLS_PARAMS_02
                        Dim SelectIncapRet As String
                        Dim drFalRets As DataRow()

                        QtyFaltas = 0

                        'TIPO CORTE ASISTENCIA
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                'FALTAS INJUSTIFICADAS
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = mPERIODO.FechaCorteInicial
                                    mFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    mFechaInicial = mPERIODO.FechaInicial
                                    mFechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                SelectIncapRet = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                                drFalRets = gdtFALTAS.Select(SelectIncapRet)
                                QtyFaltas = drFalRets.Length

                                ' Workers with ClaveTipoNomina 1 are limited to 6 days, so 8 rows
                                ' count as 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And QtyFaltas > 6 Then
                                    QtyFaltas = 6
                                End If

                                .Item("DIASF").Cap1 = QtyFaltas
                                .Item("DIASF").Total = QtyFaltas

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
    ''' Sets DVIG from Cap1 when Cap1 is nonzero or DVIG is captured. Otherwise it is
    ''' mTRABAJADOR.DiasTrabajados less DVAC, so DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCapturado As Integer = 0

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If Not .Item("DVIG").Cap1 = 0 Or .Item("DVIG").Capturado Then

                            .Item("DVIG").Total = .Item("DVIG").Cap1

                        Else

                            ' With gPARAMS02.PagoConfianza on, a worker whose type is not SA, in a
                            ' period flagged IsMesFin, is limited to 15 days when the period has
                            ' 15 or more days and DiasTrabajados exceeds 15. For example, 16 days
                            ' with 3 in DVAC give 12.
                            If gPARAMS02.PagoConfianza Then

                                If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then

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

                        'Cuando el trabajador no viene nada en la incidencia
                        If .Item("DVIG").Total < 0 Then
                            ' A negative result, as when DVAC exceeds the days worked, is floored
                            ' at 0.
                            .Item("DVIG").Total = 0
                        End If

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of types F, I, O, P, R, S and PE between the period's
    ''' cut-off dates, one day per row. It stores the count in DAUS and subtracts it from DVIG,
    ''' flooring DVIG at 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mTablaAusentismos As DataTable
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        Dim QtyAusentismos As Integer
                        Dim SelectAusRets As String
                        Dim drAusRets As DataRow()
                        Dim dias As Int32
                        Dim mes As Integer
                        Dim anno As Integer

                        mes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                        anno = CInt(mPERIODO.FechaCorteFinal.Year.ToString)

                        If mes <= 0 Then
                            mes = 12
                            anno -= 1
                        End If

                        mFechaInicial = "23/" & mes & "/" & anno

                        mFechaInicial = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString

                        mTablaAusentismos = mTRABAJADOR.GetAusentismos()

                        If Not mTablaAusentismos Is Nothing Then
                            SelectAusRets = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            drAusRets = mTablaAusentismos.Select(SelectAusRets)
                            dias = drAusRets.Length
                        End If

                        .Item("DAUS").Total = 0
                        ' With no absence table, dias keeps its default of 0.
                        .Item("DAUS").Total = dias

                        ' DVIG must already hold its working days, and a second call subtracts the
                        ' absences again.
                        .Item("DVIG").Total -= .Item("DAUS").Total

                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO inside DEDU, so that
    ''' PERC - DEDU still equals TOTA. A net of 1234.56 becomes 1235, REDO is -0.44, and DEDU falls
    ''' by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                'REDONDEAR
                Dim mValue As Double
                Dim mRedondeo As Double

                ' Math.Round with no mode rounds halves to the even neighbour, so 1234.5 becomes
                ' 1234 and REDO is 0.5.
                mValue = System.Math.Round(.Item("TOTA").Total, 0)
                mRedondeo = .Item("TOTA").Total - mValue
                mRedondeo = System.Math.Round(mRedondeo, 2)

                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mValue
                .Item("DEDU").Total += .Item("REDO").Total


            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Splits the combined total of concepts 32, 32A and 33 into exempt and taxed parts under one
    ''' cap, filling the cap in the order 32, 32A, 33. It writes EX32, EX32A and EX33 and the Exento
    ''' and Gravado of each concept, replacing what the pricing steps set. It must therefore run
    ''' after p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_ and p_33_PRIMA_ANTIGUEDAD_.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vAntiguedad As Double
            Dim vAntiguedadDF As Integer

            Dim mSalMinZona As Double = gPARAMS02.SalarioMinimoDf
            Dim mTopeCorpIndem As Double
            Dim vAntiAnios As Double
            Dim vAntiAniosDF As Double
            Dim vCorpIndem As Double
            Dim vCorpIndemAnios As Double

            Dim vIndenzDF As Double
            Dim vIndenzN1 As Double
            Dim vIndenzN2 As Double
            Dim vIndenzN3 As Double
            Dim mExento32 As Double
            Dim mExento32A As Double
            Dim mExento33 As Double

            vAntiAnios = mTRABAJADOR.Antiguedad
            vAntiguedadDF = Math.Round(vAntiAnios, 0)
            ' The cap is 90 times gPARAMS02.SalarioMinimoDf per year of mTRABAJADOR.Antiguedad,
            ' rounded with Math.Round, where halves go to the even number: 2.5 years count as 2,
            ' and a SalarioMinimoDf of 200 with 3 years gives 54000.
            mTopeCorpIndem = mSalMinZona * 90 * vAntiguedadDF
            vIndenzDF = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            vIndenzN1 = mCONCEPTOS.Item("32").Total
            vIndenzN2 = mCONCEPTOS.Item("32A").Total
            vIndenzN3 = mCONCEPTOS.Item("33").Total

            vCorpIndem = 0
            vCorpIndemAnios = 0
            vAntiguedad = 0

            If vIndenzDF > 0 Then

                ' A combined total within the cap leaves every part fully exempt; a total of zero
                ' or less leaves all three exempt parts at 0.
                If vIndenzDF <= mTopeCorpIndem Then

                    vCorpIndem = vIndenzN1
                    vCorpIndemAnios = vIndenzN2
                    vAntiguedad = vIndenzN3

                Else

                    ' Over the cap, 32 is exempt up to the whole cap, 32A up to what 32 leaves,
                    ' and 33 up to what both leave. A cap of 54000 with 40000, 20000 and 5000
                    ' gives 40000, 14000 and 0 exempt.
                    If vIndenzN1 >= mTopeCorpIndem Then

                        vCorpIndem = mTopeCorpIndem
                    Else

                        vCorpIndem = vIndenzN1

                        If vIndenzN2 >= (mTopeCorpIndem - vCorpIndem) Then

                            vCorpIndemAnios = (mTopeCorpIndem - vCorpIndem)
                        Else

                            vCorpIndemAnios = vIndenzN2

                            If vIndenzN3 >= (mTopeCorpIndem - vCorpIndem - vCorpIndemAnios) Then

                                vAntiguedad = mTopeCorpIndem - vCorpIndem - vCorpIndemAnios
                            Else

                                vAntiguedad = vIndenzN3

                            End If

                        End If

                    End If

                End If

            Else

                vCorpIndem = 0
                vCorpIndemAnios = 0
                vAntiguedad = 0

            End If

            mExento32 = vCorpIndem
            mExento32A = vCorpIndemAnios
            mExento33 = vAntiguedad

            ' The EX totals are assigned rather than added, so a repeat call gives the same
            ' figures. Nothing is added to EXEN here.
            mCONCEPTOS.Item("EX32").Total = mExento32
            mCONCEPTOS.Item("EX32A").Total = mExento32A
            mCONCEPTOS.Item("EX33").Total = mExento33

            mCONCEPTOS.Item("32").Exento = mExento32
            mCONCEPTOS.Item("32A").Exento = mExento32A
            mCONCEPTOS.Item("33").Exento = mExento33


            ' Gravado is the remainder of each total after its exempt part, so 20000 with 14000
            ' exempt leaves 6000 taxed.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order on the shared collections. It
    ''' computes the day counts first, then the earnings, the exemption split for 32, 32A and 33,
    ''' total earnings and the taxable base. It then runs the deductions and the tax step chosen by
    ''' gPARAMS02.ISPTProyectaPeriodo, followed by the provisions, the final totals and the payment
    ''' steps. LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me

                ' The day counts run before any money step because the formulas in this class read
                ' DVIG, DVAC, DNOM, SEPD, DPEND and DAUS.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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


                ' SEPD is computed only for periods whose Categoria is SEMANAL; otherwise it keeps
                ' whatever the collection already held.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' 1)  INICIO DE CALCULOS 
                '      --------------------
                ' 1.1) PRIMER BLOQUE DE FORMULAS ( PERCepcionES )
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
                .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' - 10) CALCULO DE TIEMPO EXTRA
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                ' - 15) TURNOS DOBLES
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 19) PRIMA DOMINICAL
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 20) VACACIONES --  EN FINIQUITO SOLO CONTEMPLA VACACIONES CON GOCE DE SUELDO
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion runs before the concept 21 step, so the days it seeds
                ' into 21 are there when that step reads them.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' - 21) PRIMA VACACIONAL
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '- 22) PREMIO POR PRODUCTIVIDAD
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '- 29) OTRAS PERCEPCIONES
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '- 30) AGUINALDO
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                '- 32) Indemnizaciones
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The steps that price 32, 32A and 33 must stay ahead of c_EXENTOS_INDEMNIZACION_,
                ' which splits their totals under one cap.
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '- 39) CALCULO INDEMNIZACIONES EXENTOS
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 40) OTRAS PERCEPCIONES GRAVADAS
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '- 41) PREMIO POR ASISTENCIA
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' - 42) FONDO DE AHORRO TRABAJADOR (APORTACION)
                '----------------------------------------------------------------------------
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


                ' - 45) VALES DE DESPENSA
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' - 46) Subsidio por Incapacidad
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' - 49) Prevision Social
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' - 49Z) LIQUIDACION DE INTERESES DE CAJA
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                ' - 50) AJUSTE MENOR A $10.00
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '   CALCULOS PRELIMINARES PARA IMPUESTOS SOBRE SALARIOS 
                '   Para no afectar los calculos del ISR se ejecutan al final del bloque de percepciones
                '   debido a que afectan el proceso de los imponibles
                ' - 99 TOTAL PERCEPCIONES

                '------------------------------------------------------------------------------------------
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' c_PERC_PERCEPCIONES_ runs here, ahead of deductions and tax, and runs again near
                ' the end once the deductions are known.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------------------------------------

                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' - 50 DEDUCCIONES

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' - 51) IMPUESTO SOBRE SALARIOS
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' Values 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN and 2 uses
                    ' d_51_ISPT_Proyecta. Any other value runs no tax step.
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' - 52) DEDUCCIONES IMSS 
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' - 53) VALES DE DESPENSA
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 54) FONDOS DE AHORRO
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ' - 55) PENSION ALIMENTICIA
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 56 INFONAVIT DESCUENTO VIVIENDA
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    ' The concept 56 step runs only when DVIG is above 0. The concept 66 step
                    ' below is gated the same way and also needs a nonzero 56.
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' - 59 COMEDOR
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60B_SEGURO_AUTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' - 61 ANTICIPO DE SUELDO
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' - 66 DESCUENTOS SEGURO VIVIEDA INFONAVIT IMSS
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The earnings and deductions totals are recomputed after all deduction and
                ' provision steps, ahead of the payment steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 4) CHEQUES DE NOMINA ELECTRONICA
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 4) 2% sobre el saldo neto acumulado mensual si hubiera monto negativo
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try


    End Sub


#End Region

End Class
