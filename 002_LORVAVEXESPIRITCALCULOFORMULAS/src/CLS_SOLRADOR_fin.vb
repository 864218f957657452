' Computes a worker's termination settlement by filling entries of a concept collection keyed by
' code. Each method reads some entries and writes Total, Exento, Gravado and capture values back
' into the same shared collection. Most methods first honour a captured entry, taking its Cap1,
' Cap2 or Cap3 as given; otherwise they derive the amount from the worker's wage and dates, the
' settlement record, saved balances, yearly accumulations or the value from GetSalarioMinimo_.
' Taxable portions go to the PGR1, PGR2 or PGR3 buckets and exempt portions to EX-prefixed entries
' and EXEN. ProcesarCalculoFiniquito runs the sequence, and order matters because later methods
' read what earlier ones wrote. Each method catches its own exceptions and shows them in a message
' box, so a failing step leaves its entries partly set while the sequence continues.
Imports Minetra.AppManager
Imports System.Windows.Forms
Imports Procnasa.ControlComponents


Partial Public Class CLS_SOLRADOR_fin
    Inherits CLS_SOLRADOR

    Private OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 and splits them into exempt and taxable parts.
    ''' All capped concepts share one exempt limit: five times the daily minimum from
    ''' GetSalarioMinimo_, times a multiplier of 1 or 2. Concepts 17 and 18 only get what EX10, and
    ''' then EX17, left of that limit. Taxable parts are added to PGR1, and exempt parts end in
    ''' EX10, EX17 and EX18 and then EXEN. Example: wage 400, 6 hours in 10 and minimum 250 give
    ''' Total 600, limit 1250, exempt 300 and taxable 300.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim I As Integer
            Dim mSMDIA As Double
            Dim mSMDIATOPE_2_Horas_Semana As Double
            Dim mT9_HrsDobles As Integer
            Dim mT9_HrsTriples As Integer
            Dim _10_DobleMonto As Double
            '                   = (SueldoDiario/8) * 2  * Horas

            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim PERIODO As CLS_PERIODO

            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' Only 10, 11 and EX10 are zeroed. 17, 18, EX17 and EX18 keep their earlier values
                ' unless their own captured branch below rewrites them, and EXEN at the end adds
                ' EX17 and EX18 as they stand.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes from concept 10's captured hours and is used for all three
                ' capped concepts: fewer than 9 hours gives 1, and 9 or more gives 2, which
                ' doubles the limit.
                mT9_HrsDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                With .Item("10")
                    If .Capturado Then
                        mSMDIA = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                        mSMDIATOPE_2_Horas_Semana = mSMDIA * 5 * mT9_HrsDobles

                        ' The hourly rate is the daily wage over an 8-hour day, paid double for
                        ' each captured hour in Cap1.
                        .Total = (TRABAJADOR.SueldoDiario / 8) * 2 * .Cap1
                        ' A worker earning no more than the daily minimum gets the whole amount
                        ' exempt, and nothing is added to PGR1.
                        If TRABAJADOR.SueldoDiario <= mSMDIA Then
                            mCONCEPTOS("EX10").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Above the minimum, half the amount is exempt as long as that half
                            ' fits under the limit; otherwise the exempt part is the limit and
                            ' everything above it is taxable. Example: Total 3000 with limit 1250
                            ' has a half of 1500, which is over, so EX10 is 1250 and PGR1 grows by
                            ' 1750.
                            If .Total / 2 <= mSMDIATOPE_2_Horas_Semana Then
                                mCONCEPTOS("EX10").Total = .Total / 2
                                mCONCEPTOS("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS("EX10").Total = mSMDIATOPE_2_Horas_Semana
                                mCONCEPTOS("PGR1").Total += .Total - mSMDIATOPE_2_Horas_Semana
                                .Exento = mSMDIATOPE_2_Horas_Semana
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                With .Item("11")
                    If .Capturado Then
                        ' Triple hours have no exempt part: the whole amount (daily wage over 8,
                        ' times 3, times the hours) goes to PGR1.
                        .Total = (TRABAJADOR.SueldoDiario / 8) * 3 * .Cap1
                        mCONCEPTOS("PGR1").Total += .Total
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End If
                End With

                With .Item("17")
                    If .Capturado Then
                        ' Recomputed here because mSMDIA and the limit are only set inside the
                        ' captured branch of 10, and 17 may be captured when 10 is not.
                        mSMDIA = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                        mSMDIATOPE_2_Horas_Semana = mSMDIA * 5 * mT9_HrsDobles

                        ' Unlike 10, this concept is priced per day rather than per hour: daily
                        ' wage times 2 times the captured count in Cap1.
                        .Total = TRABAJADOR.SueldoDiario * 2 * .Cap1
                        If TRABAJADOR.SueldoDiario <= mSMDIA Then
                            mCONCEPTOS("EX17").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' The limit is shared with EX10, so only what remains after EX10 can
                            ' be exempt. Example: limit 1250, EX10 300 and Total 2000 give a half
                            ' of 1000; 1000 plus 300 exceeds 1250, so EX17 becomes 950 and 1050
                            ' goes to PGR1 and Gravado.
                            If .Total / 2 + mCONCEPTOS("EX10").Total <= mSMDIATOPE_2_Horas_Semana Then
                                mCONCEPTOS("EX17").Total = .Total / 2
                                mCONCEPTOS("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS("EX17").Total = mSMDIATOPE_2_Horas_Semana - mCONCEPTOS("EX10").Total
                                mCONCEPTOS("PGR1").Total += .Total - mCONCEPTOS("EX17").Total
                                .Exento = mSMDIATOPE_2_Horas_Semana - mCONCEPTOS("EX10").Total
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                With .Item("18")
                    If .Capturado Then
                        mSMDIA = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                        mSMDIATOPE_2_Horas_Semana = mSMDIA * 5 * mT9_HrsDobles

                        .Total = TRABAJADOR.SueldoDiario * 2 * .Cap1
                        If TRABAJADOR.SueldoDiario <= mSMDIA Then
                            mCONCEPTOS("EX18").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Same split as 17, with the remaining limit reduced by both EX10 and
                            ' EX17.
                            If .Total / 2 + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total <= mSMDIATOPE_2_Horas_Semana Then
                                mCONCEPTOS("EX18").Total = .Total / 2
                                mCONCEPTOS("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS("EX18").Total = mSMDIATOPE_2_Horas_Semana - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("PGR1").Total += .Total - mCONCEPTOS("EX18").Total
                                .Exento = mSMDIATOPE_2_Horas_Semana - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                ' EXEN is increased, not reset, so it accumulates together with exempt amounts
                ' that other methods add to it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            ' A failure shows the message and leaves the entries as far as they were set; the
            ' caller keeps going.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the proportional vacation concept 20A through one of three paths. A captured entry uses
    ''' Cap1 as days times the daily wage, or else Cap2 as an amount. Any settlement key other than
    ''' F09 uses the accrued-days calculation, and F09 uses a days-by-years lookup. Afterwards it
    ''' seeds concept 21 with 20A's days, so the vacation premium is computed from them.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            ' Captured amounts are taxable in full and added to PGR1. A captured entry with both
            ' Cap1 and Cap2 at zero yields a total of zero.
            If mCONCEPTOS("20A").Capturado = True Then
                If mCONCEPTOS("20A").Cap1 <> 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("20A").Cap2 <> 0 Then
                    mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap2
                Else
                    mCONCEPTOS("20A").Total = 0
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("20A").Total
                mCONCEPTOS("20A").Exento = 0
                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                Dim _12V_Sal_meses As Double
                Dim _12V_Sal_dias As Integer
                Dim _13V_Sal_dias As Integer
                Dim tmpTRABAJADOR_FechaAniversario As Date
                Dim dias As Double

                'VACACIONES METODO NORMAL
                _12V_Sal_meses = CLS_TRABAJADORc.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)
                ' When the termination date falls before this date, it is moved back a year before
                ' days are counted.
                tmpTRABAJADOR_FechaAniversario = fnUltimoAniversario(TRABAJADOR.FechaIngreso)

                If TRABAJADOR.FechaBaja < tmpTRABAJADOR_FechaAniversario Then
                    tmpTRABAJADOR_FechaAniversario = DateAdd(DateInterval.Year, -1, tmpTRABAJADOR_FechaAniversario)
                End If

                ' Both ends are counted, hence the +1. Accrued days are the yearly entitlement
                ' PrestacionVacaciones spread per calendar day: with 12 days a year and 100 days
                ' counted, 12/365 times 100 adds about 3.29 days to the balance from
                ' GetSaldoDiasVacaciones.
                _13V_Sal_dias = DateDiff(DateInterval.Day, tmpTRABAJADOR_FechaAniversario, TRABAJADOR.FechaBaja) + 1
                dias = (TRABAJADOR.PrestacionVacaciones / 365)

                _12V_Sal_meses += (dias * _13V_Sal_dias)

                With mCONCEPTOS("20A")

                    ' The days (balance plus accrual) are paid at the daily wage, and the whole
                    ' amount is taxable and added to PGR1.
                    Dim Can As Double = _12V_Sal_meses * mTRABAJADOR.SueldoDiario
                    Dim Mont As Double = (Can + .Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the day count so the step after this If can copy it into concept
                    ' 21.
                    .Cap1 = _12V_Sal_meses
                    .Total = Can
                    mCONCEPTOS("PGR1").Total += Can
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                Dim mDIAS As Integer
                Dim mANIOS_EXTERNO As Integer
                Dim mANIOS As Integer
                Dim mDIASPV As Double
                Dim mFACTORxDIAS As DataTable

                ' Years of service count both ends. Because mDIAS is an Integer, the quotient by
                ' 365 is rounded to the nearest whole number on assignment before the truncate, so
                ' 548 days (about 1.50 years) gives 2 years. Anything below one year is raised to
                ' 1.
                mDIAS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                mDIAS = (mDIAS / 365)
                mANIOS = Convert.ToInt32(Decimal.Truncate(mDIAS))
                mANIOS = IIf(mANIOS <= 0, 1, mANIOS)

                mDIASPV = 0
                ' The first row of the returned table supplies VACACIONES_DIF as the day count,
                ' and a null column reads as 0. A Nothing table leaves 0 days, while an empty
                ' table makes Rows(0) throw, which the Catch reports.
                mFACTORxDIAS = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOS)
                If Not mFACTORxDIAS Is Nothing Then
                    Dim mROW As DataRow
                    mROW = mFACTORxDIAS.Rows(0)
                    mDIASPV = IIf(IsDBNull(mROW("VACACIONES_DIF")) = False, mROW("VACACIONES_DIF"), 0)
                End If

                ' This path sets Exento to 0 and Gravado to the full amount but, unlike the other
                ' two paths, adds nothing to PGR1.
                With mCONCEPTOS("20A")
                    .Cap1 = mDIASPV
                    .Total = mDIASPV * mTRABAJADOR.SueldoDiario
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End If

            ' When concept 21 has neither captured days nor a capture flag, it inherits 20A's Cap1
            ' and is flagged as captured. p_21_PRIMA_VACACIONAL_FIN_ then takes its captured
            ' branch.
            If Not mCONCEPTOS("21").Cap1 <> 0 And Not mCONCEPTOS("21").Capturado Then
                mCONCEPTOS("21").Cap1 = mCONCEPTOS("20A").Cap1
                mCONCEPTOS("21").Capturado = True
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Routes concept 21. A captured entry first gets Cap2 from the worker's f_pvaca and goes to
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_; anything else goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' Because p_20A_VacacionesProporcion may flag 21 as captured, which branch runs depends on
    ''' that earlier call.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            With CONCEPTOS("21")
                If .Capturado Then
                    CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus concept 30 and splits it into exempt EX30 and taxable PGR2. A
    ''' captured entry takes Cap1, else Cap2, as an amount. Otherwise the settlement key decides
    ''' between a pro-rated count over the termination year and a days-by-years lookup for F09. The
    ''' exempt limit is applied after whichever path ran.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mAUSENTISMOS As DataTable
            Dim mDIASFALTAS As Integer
            Dim mCADENA As String
            Dim mRESULTADO As DataRow()
            Dim mFECHA As Date
            Dim mDIAS As Integer
            Dim mCantidad As Double
            Dim mMonto As Double

            With mCONCEPTOS("30")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year comes from the termination date, and a later hire date replaces
                    ' it. Day and month are both 01, so the culture's date order cannot change
                    ' the result.
                    mFECHA = "01/01/" & TRABAJADOR.FechaBaja.Year.ToString()

                    ' When the hire date is on or after the start of the termination year, the
                    ' hire date becomes the start of the count.
                    If TRABAJADOR.FechaIngreso >= mFECHA Then
                        mFECHA = TRABAJADOR.FechaIngreso
                    End If

                    mAUSENTISMOS = TRABAJADOR.GetAusentismos
                    If Not mAUSENTISMOS Is Nothing Then
                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order, hence the fixed format. Only absence types F, P, X and S inside
                        ' the window reduce the days; with no absence table the absence count
                        ' stays 0.
                        mCADENA = "(fecha_ausentismo>=#" & Format(mFECHA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mRESULTADO = mAUSENTISMOS.Select(mCADENA)
                        mDIASFALTAS = mRESULTADO.Length
                    End If

                    ' Absences are subtracted from the exclusive day difference, and the +1 below
                    ' then counts both ends. A termination date before the start gives 0 days.
                    mDIAS = DateDiff(DateInterval.Day, mFECHA, TRABAJADOR.FechaBaja)
                    mDIAS -= mDIASFALTAS

                    If TRABAJADOR.FechaBaja >= mFECHA Then
                        mDIAS = mDIAS + 1
                    Else
                        mDIAS = 0
                    End If

                    ' Bonus days are the yearly entitlement spread per calendar day. Example:
                    ' PrestacionAguinaldo 15 and 146 days give 15/365 times 146 = 6 days, which at
                    ' a daily wage of 400 is 2400.
                    mCantidad = (TRABAJADOR.PrestacionAguinaldo / 365)
                    mCantidad = mCantidad * mDIAS
                    mMonto = mCantidad * TRABAJADOR.SueldoDiario

                    .Cap1 = (TRABAJADOR.PrestacionAguinaldo / 365) * mDIAS
                    .Total = mMonto

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim mANIOS_EXTERNO As Integer
                    Dim mANIOS As Integer
                    Dim mDIASAGUI As Integer
                    Dim mFACTORxDIAS As DataTable

                    ' Same year calculation as the F09 path of p_20A_VacacionesProporcion:
                    ' rounding on assignment to the Integer mDIAS, then truncation, with a floor
                    ' of 1 year.
                    mDIAS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mDIAS = (mDIAS / 365)
                    mANIOS = Convert.ToInt32(Decimal.Truncate(mDIAS))
                    mANIOS = IIf(mANIOS <= 0, 1, mANIOS)

                    mDIASAGUI = 0
                    ' AGUINALDO_DIF from the first row gives the number of days. A null column or
                    ' a Nothing table gives 0 days.
                    mFACTORxDIAS = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOS)
                    If Not mFACTORxDIAS Is Nothing Then
                        Dim mROW As DataRow
                        mROW = mFACTORxDIAS.Rows(0)
                        mDIASAGUI = IIf(IsDBNull(mROW("AGUINALDO_DIF")) = False, mROW("AGUINALDO_DIF"), 0)
                    End If

                    .Cap1 = mDIASAGUI
                    .Total = mDIASAGUI * TRABAJADOR.SueldoDiario
                End If

            End With

            Dim mUMA As Double

            ' The exempt limit is 30 times the value from GetSalarioMinimo_, less the EX30 already
            ' accumulated for the year, and never below zero. Example: 250 times 30 is 7500; with
            ' 2000 already exempt the limit is 5500, so a bonus of 6000 gives EX30 5500 and adds
            ' 500 to PGR2.
            mUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mUMA -= mANUALES("EX30").AcumuladoAnual
            mUMA = IIf(mUMA < 0, 0, mUMA)

            If CONCEPTOS("30").Total > mUMA Then
                CONCEPTOS("EX30").Total = mUMA
                CONCEPTOS("PGR2").Total += CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                CONCEPTOS("30").Exento = mUMA
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            Else
                ' At or under the limit the whole bonus is exempt, and PGR2 grows by zero.
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
                CONCEPTOS("PGR2").Total += CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the indemnity concept 32 without splitting it; c_EXENTOS_INDEMNIZACION_ later sets its
    ''' exempt and taxable parts. For keys other than F05, a captured Cap1 is days at the daily
    ''' wage, else Cap2 or Cap3 is an amount. Uncaptured, the settlement record supplies the first
    ''' non-zero of amount, months, indemnity days or seniority days. For F05 the record fields are
    ''' used whether or not the entry is captured, with Cap3 as the daily rate instead of the wage.
    ''' The key is compared as stored, without Trim.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Checks run in order and the first non-zero one wins; if all four are zero,
                    ' Cap1 and Total keep their previous values. The months check tests
                    ' IndemnizacionMeses, while the days and amount come from AntiguedadMeses
                    ' times 30.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap3 is the daily rate in this branch: it converts the amount to days
                        ' and prices each day count below.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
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
    ''' Sets concept 32A as a fully taxable amount added to PGR3. A captured Cap1, else Cap2, is
    ''' taken as an amount. Otherwise the days are the settlement's AntiguedadDias per year of the
    ''' worker's Antiguedad; the /365 and *365 cancel, so 20 days and 3.5 years give 70 days, which
    ''' at a daily wage of 400 is 28000. Exento is set to 0 here and replaced later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSMDIA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS("32A")
                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                Else
                    mCONCEPTOS("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
            End With

            ' This runs whether or not the entry was captured, so each call adds 32A's Total to
            ' PGR3 again.
            CONCEPTOS("PGR3").Total += CONCEPTOS("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is taken only from captured Cap1, else Cap2. When it is not captured, its Total
    ''' is left as it was and is still added, fully taxable, to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            CONCEPTOS("PGR2").Total += CONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seniority premium 33, with the daily base limited to twice the value from
    ''' GetSalarioMinimo_. A captured Cap1 counts days at that base, else Cap2 is an amount.
    ''' Uncaptured, Cap1 becomes the settlement's PrimaAntiguedad days per year, and the total
    ''' multiplies base, days and Antiguedad. Example: minimum 250 and wage 600 (above 500) give a
    ''' base of 500; 12 days and 4 years then give 24000. No exempt split happens here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO)
        Try
            Dim mSMDIA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS("33")
                If mCONCEPTOS("33").Capturado Then
                    If mCONCEPTOS("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (mSMDIA * 2) Then
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mSMDIA * 2)
                        Else
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > (mSMDIA * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((mSMDIA * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings-fund concept 44, which is wholly exempt. Captured, the first
    ''' non-zero of Cap1, Cap2 and Cap3 is the amount. Otherwise the saved balance 54 plus this
    ''' run's concept 42 is paid; if that balance is Nothing, Total and Exento keep their earlier
    ''' values and only 42 is added. EX44 is assigned here rather than added to, so this must run
    ''' before p_44A_LiquidacionFondoAhorroEmpresa, which adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Works like p_44_LiquidacionFondoAhorroTrabajador but for concept 44A with balance 54A, also
    ''' adding concept 42. It adds to EX44, so both exempt amounts end up there.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Computes meal-voucher concept 45. A captured Cap1 is the amount; otherwise the amount is
    ''' daily wage times eligible days times a percentage from gPARAMS02, chosen by the first letter
    ''' of TipoTrabajador. The amount is capped at a monthly limit, then rounded to whole units. The
    ''' exempt part is recorded in EX49 and added to EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Dias As Double

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' Eligible days are the sum of two lookups keyed by the trimmed worker key, the
            ' period's year and its accumulation month, one for the previous month and one for the
            ' current month.
            Dias = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Dias += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            ' The Integer copy, rounded from Dias, prices the amount, while the test below uses
            ' the unrounded Dias.
            Dim mDIAS As Integer = Dias

            Dim mSMDIA As Double
            Dim mSMMES As Double
            Dim mCAL1 As Double, Cal2 As Double
            Dim mPORCENTAJE As Double
            Dim mMONTO As Double = 0

            mSMDIA = GetSalarioMinimo_(TRABAJADOR, mPERIODO)
            mSMMES = mSMDIA * 30
            ' The monthly limit is 30 times the daily minimum, rounded to whole units with
            ' Math.Round's ties-to-even rule.
            mSMMES = Math.Round(mSMMES, 0)

            With CONCEPTOS

                .Item("45").Total = 0

                If .Item("45").Capturado Then
                    mMONTO = .Item("45").Cap1
                ElseIf Dias <> 0 Then
                    'Sindicalizado
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPORCENTAJE = gPARAMS02.ValesDespensaSp
                        mMONTO = TRABAJADOR.SueldoDiario * mDIAS * mPORCENTAJE
                    Else
                        mPORCENTAJE = gPARAMS02.ValesDespensaCp
                        mMONTO = TRABAJADOR.SueldoDiario * mDIAS * mPORCENTAJE
                    End If
                End If

                ' A zero amount, including the case of no eligible days, leaves 45 at the zero set
                ' above and exits before EX49, EXEN or PGR1 are touched. A non-zero amount above
                ' the monthly limit is cut to the limit.
                If mMONTO <> 0 Then
                    If mMONTO > mSMMES Then
                        mMONTO = mSMMES
                    End If
                Else
                    Exit Function
                End If

                ' Rounds half down: a fraction above 0.5 goes up, and exactly 0.5 or less is
                ' dropped. Example: 1234.50 becomes 1234 and 1234.51 becomes 1235.
                If mMONTO - Decimal.Truncate(mMONTO) > 0.5 Then
                    mMONTO = Decimal.Truncate(mMONTO) + 1
                Else
                    mMONTO = Decimal.Truncate(mMONTO)
                End If

                .Item("45").Total = mMONTO

                ' The amount was already capped at the whole-number mSMMES, and rounding cannot
                ' pass a whole number. So Cal2 equals Total here, and the taxable part added to
                ' PGR1 is zero.
                Cal2 = IIf(.Item("45").Total <= mSMMES, .Item("45").Total, mSMMES)
                .Item("EX49").Total = Cal2
                .Item("EXEN").Total += .Item("EX49").Total

                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                .Item("45").Exento = Cal2
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes the first non-zero captured value, or else the saved balance 64. With no
    ''' captured entry and no such balance, Total is left unchanged. No exempt or taxable split is
    ''' made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS("49Y")
            CONCEPTOS = mCONCEPTOS

            With CONCEPTO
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

                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is only set from a captured entry; otherwise its Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS("49Z")
            CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    'ISPT
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes monthly income tax IMP1, credit CRED and the net result 51 or 51A. The taxable
        ' base is this run's PGR1 plus the month's accumulated PGR1. Tax uses the bracket row from
        ' GetTablaImpuestos113: the base minus LimiteInferior, times Excedente percent, plus
        ' CuotaFija, less tax already accumulated in the month. Example: base 10000, lower limit
        ' 9000, rate 20 and fixed 800 give 1000, and with 600 accumulated IMP1 is 400. Credit is
        ' CuotaFija from table 115 less accumulated credit.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mMES_AFECTADOS As Integer
            Dim mPGR1 As Double
            Dim mTOTAL_CREDITO As Double
            Dim mTOTAL_IMPUESTO As Double
            Dim mLIMITE_INFERIOR As Double
            Dim mCUOTA_FIJA As Double
            Dim mEXEDENTE_LI As Double

            mMES_AFECTADOS = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            mMES_AFECTADOS = IIf(mMES_AFECTADOS <= 0, 1, mMES_AFECTADOS)

            ' A captured PGR1 replaces the computed bucket and is used alone, without the monthly
            ' accumulation.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                mPGR1 = CONCEPTOS("PGR1").Total
            Else
                mPGR1 = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
            End If

            Dim mTABLA_IMPUESTOS As CLS_TABLAS_IMPUESTOS
            Dim mSUBSIDIO As CLS_TABLAS_IMPUESTOS
            Dim mCREDITO As CLS_TABLAS_IMPUESTOS

            mTABLA_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
            mSUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
            mCREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

            If CONCEPTOS("IMP1").Capturado Then
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
            Else
                mLIMITE_INFERIOR = mTABLA_IMPUESTOS.LimiteInferior
                mCUOTA_FIJA = mTABLA_IMPUESTOS.CuotaFija
                mEXEDENTE_LI = mTABLA_IMPUESTOS.Excedente / 100
                mTOTAL_IMPUESTO = ((mPGR1 - mLIMITE_INFERIOR) * mEXEDENTE_LI) + mCUOTA_FIJA
                CONCEPTOS("IMP1").Total = mTOTAL_IMPUESTO - ANUALES("IMP1").AcumuladoMensual
            End If

            If CONCEPTOS("CRED").Capturado Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            Else
                mTOTAL_CREDITO = mCREDITO.CuotaFija
                CONCEPTOS("CRED").Total = mTOTAL_CREDITO - ANUALES("CRED").AcumuladoMensual
            End If

            Dim mSUBSIDIO_MENSUAL As Double
            ' A positive difference goes to 51; example: IMP1 400 and CRED 50 give 51 = 350. A
            ' zero or negative difference goes to 51A, but the check below then zeroes both, so
            ' without capture 51A always ends at 0.
            mSUBSIDIO_MENSUAL = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total
            CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total

            If mSUBSIDIO_MENSUAL > 0 Then
                CONCEPTOS("51").Total = mSUBSIDIO_MENSUAL 'Guardar valor sin prorrateo para utiliza en la tabla creditos
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = mSUBSIDIO_MENSUAL
            End If

            If CONCEPTOS("51A").Total <> 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
            End If

            ' Captured values override last. When both 51 and 51A are captured, 51A wins and 51 is
            ' cleared.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 is a captured Cap1, or else mirrors the meal-voucher total 45, so it must run
    ''' after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund concept 54B. Captured, the first non-zero of Cap1, Cap2 and
    ''' Cap3 is the amount. Otherwise, and only when balance 54 exists, it is balance 54 plus
    ''' balance 54A (0 when missing) plus twice this run's concept 42, less the 54B already
    ''' accumulated in the year. Only 42 is doubled; example: 5000 plus 5000 plus 2 times 300 minus
    ''' 1000 gives 9600.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mACUMULADO_ANUAL As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO

            mACUMULADO_ANUAL = mANUALES("54B").AcumuladoAnual
            CONCEPTO = mCONCEPTOS("54B")
            CONCEPTOS = mCONCEPTOS

            With CONCEPTO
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

                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + (If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo)) + (CONCEPTOS("42").Total) * 2 - mACUMULADO_ANUAL
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is only set from a captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim _66_OTROS_DESCUENTOS_DV As Double
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets days worked DVIG, never below zero. A captured Cap1 is used as is. Otherwise DVIG is
    ''' the worker's DiasTrabajados less vacation days DVAC, with one limit: when PagoConfianza is
    ''' on, the worker type is not SA, the period is flagged IsMesFin, the period has at least 15
    ''' days and more than 15 were worked, the days are limited to 15. Example: 16 worked, 3
    ''' vacation and a 16-day period give 12 rather than 13.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim DiasBaseCal As Integer = 0
        Try
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mAUSENTISMOS As DataTable
            Dim DED_FALTAS As Double
            Dim mFECHA_DAUS_INICIAL As Date
            Dim mFECHA_DAUS_FINAL As Date
            Dim mdias As Integer
            Dim anio As Integer
            Dim mes As Integer
            Dim mRESULTADO As DataRow()
            Dim mCADENA As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            mes = CInt(PERIODO.FechaCorteFinal.Month.ToString()) - 1
            anio = CInt(PERIODO.FechaCorteFinal.Year.ToString())

            ' For January, both statements after Then belong to the single-line If, giving month
            ' 12 of the previous year.
            If mes <= 0 Then mes = 12 : anio = anio - 1

            ' del 23 al 22
            mFECHA_DAUS_INICIAL = "23/" & mes & "/" & anio
            mFECHA_DAUS_FINAL = "22/" & PERIODO.FechaCorteFinal.Month().ToString() & "/" & PERIODO.FechaCorteFinal.Year.ToString()

            ' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates, one
            ' per matching row. The count is stored in DAUS and subtracted from DVIG without going
            ' below zero, so DVIG must already be set. With no absence table the count is 0.
            mAUSENTISMOS = TRABAJADOR.GetAusentismos
            If Not mAUSENTISMOS Is Nothing Then
                mCADENA = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mRESULTADO = mAUSENTISMOS.Select(mCADENA)
                mdias = mRESULTADO.Length
            End If
            With CONCEPTOS
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mdias
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA (PERC minus DEDU) to whole units and books the removed fraction as
    ''' REDO, rounded to cents and added to DEDU, so PERC minus the new DEDU equals TOTA. Example:
    ''' net 8000.37 gives TOTA 8000 and REDO 0.37, while 8000.62 gives 8001 and REDO -0.38, which
    ''' lowers DEDU. Math.Round rounds ties to even, so 8000.5 becomes 8000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RESULTADOENTERO As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'TOTAL DE NOMINA
            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            RESULTADOENTERO = Math.Round(CONCEPTOS("TOTA").Total, 0)
            Dim REDO As Double
            REDO = CONCEPTOS("TOTA").Total - RESULTADOENTERO
            REDO = Math.Round(REDO, 2)
            CONCEPTOS("REDO").Total = REDO
            CONCEPTOS("TOTA").Total = RESULTADOENTERO
            CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            'END TOTAL DE NOMINA
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits one shared exempt limit across indemnity concepts 32, 32A and 33, and sets each one's
    ''' EX entry, Exento and Gravado. The limit is 90 times SalarioMinimoDf per whole year of
    ''' Antiguedad. If the three together fit under it, all are exempt; otherwise the limit is
    ''' filled in the order 32, 32A, 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _32_Monto, _32A_Monto, _33_Monto As Double

        Try

            ' Antiguedad rounds to a whole year with ties to even, so half a year or less gives 0
            ' years and a limit of 0.
            Dim antig As Integer = Math.Round(Math.Round(mTRABAJADOR.Antiguedad, 0))
            Dim SalMin As Double = gPARAMS02.SalarioMinimoDf
            Dim mTopeExento As Double = (SalMin * 90) * antig

            Dim sumMontos As Double = (mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total)

            _32_Monto = mCONCEPTOS("32").Total
            _32A_Monto = mCONCEPTOS("32A").Total
            _33_Monto = mCONCEPTOS("33").Total

            Dim X32 As Double = 0
            Dim X32A As Double = 0
            Dim X33 As Double = 0

            ' Example: minimum 250 and 4 years give a limit of 90000. With 32 at 60000, 32A at
            ' 20000 and 33 at 24000, the sum 104000 is over it, so 32 gets 60000 exempt, 32A 20000
            ' and 33 the remaining 10000, leaving 14000 of 33 taxed.
            If sumMontos > 0 Then

                If sumMontos <= mTopeExento Then
                    X32 = _32_Monto
                    X32A = _32A_Monto
                    X33 = _33_Monto
                Else
                    ' When 32 alone reaches the limit, it takes all of it and 32A and 33 stay
                    ' fully taxable. Likewise, 33 gets nothing when 32A uses up the rest.
                    If _32_Monto >= mTopeExento Then  'Monto Completo
                        X32 = mTopeExento
                    Else
                        X32 = _32_Monto

                        If _32A_Monto >= (mTopeExento - X32) Then 'DiasSueldo
                            X32A = mTopeExento - X32
                        Else
                            X32A = _32A_Monto
                            If _33_Monto >= (mTopeExento - X32 - X32A) Then
                                X33 = mTopeExento - X32 - X32A
                            Else
                                X33 = _33_Monto
                            End If
                        End If
                    End If

                End If
            Else
                X32 = 0
                X32A = 0
                X33 = 0
            End If

            mCONCEPTOS("EX32").Total = X32
            mCONCEPTOS("EX32A").Total = X32A
            mCONCEPTOS("EX33").Total = X33
            mCONCEPTOS("32").Exento = X32
            mCONCEPTOS("32A").Exento = X32A
            mCONCEPTOS("33").Exento = X33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the full settlement calculation for one worker in a fixed order over the shared concept
    ''' collection. The order is: day counts, perceptions, the indemnity exemption split, savings
    ''' and vouchers, perception and exempt totals, balances and deductions, the tax method, the
    ''' remaining deductions, provisions and final totals. Steps that read entries written by
    ''' earlier steps must keep their place after them.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As Finiquitos.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            Me.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must precede p_21_PRIMA_VACACIONAL_FIN_, whose branch depends on the capture flag
            ' this step may set on concept 21.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after 32, 32A and 33 are priced, so the shared exempt limit sees their final
            ' totals.
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs before the two savings-fund liquidations, which read concept 42's Total.
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' c_PERC_PERCEPCIONES_ runs here, ahead of tax, and runs again near the end after the
            ' deductions.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The parameter picks one tax method. Any value other than 1, 2 or 3 runs none,
            ' leaving IMP1, CRED and 51 as they stood.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' d_52_Imss here, and the provision block below, run only when Modo_Operacion starts
            ' with A.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            ' Must follow p_45_ValesDespensa_FIN, since concept 53 copies 45's Total when it is
            ' not captured.
            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            Me.c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'TOTAL DE PERCEPCIONES
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'NOMINA ELECTRONICA
            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Most called methods catch their own errors. Anything that still escapes stops the
            ' remaining steps and is shown here.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
