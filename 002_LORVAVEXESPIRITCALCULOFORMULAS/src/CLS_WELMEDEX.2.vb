' Computes payroll earning concepts for a worker by reading and writing entries of a concept
' collection keyed by concept code, each with capture fields Cap1 and Cap2, a Capturado flag and
' Total, Exento and Gravado results. Most public routines build one concept from the daily wage
' and its captured values, then add its full total into the PGR1 entry, so PGR1 must hold its
' intended base before they run and must not be fed twice. p_10_HORAS_EXTRAS_ groups overtime
' records by week, splits hours into double and triple rates, and prices them through private
' helpers that return amount arrays and share a running exempt total. Errors are shown in a
' message box instead of raised, which can leave concepts partly updated.
Imports Microsoft.VisualBasic
Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' The result comes back only through the mutated concept entries; the function declares no
    ''' return type and returns Nothing.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' When the concept was captured, Total is rebuilt as Cap1 days of daily wage plus
                ' the fixed amount Cap2. For example, Cap1 = 3, SueldoDiario = 200 and Cap2 = 50
                ' give 650. If it was not captured, whatever Total already holds is kept and still
                ' summed below.
                If .Item("07").Capturado = True Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                End If

                ' The whole total counts as taxable: Exento is forced to 0, so Gravado equals
                ' Total.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try

    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' The same pattern as concept 07, but each captured unit is worth two daily wages.
                ' Cap1 = 1, SueldoDiario = 200 and Cap2 = 0 give 400.
                If .Item("08").Capturado = True Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing overtime collection leaves every concept untouched, including the resets
        ' below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try


            With mPERIODO
                ' The inner With wins, so inside this block .Item refers to mCONCEPTOS, not to the
                ' period.
                With mCONCEPTOS
                    ' Only the 10, EX10 and 11 totals are reset. Cap1 of 10 and 11 and all of 17,
                    ' 18, EX17 and EX18 are not, so values already in them carry into the sums
                    ' below and into EXEN.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' Running exempt amount handed to each pricing helper as AcumEx and grown by
                    ' their index 3 result, so later weeks and concepts see what earlier ones
                    ' already exempted.
                    Dim EXTRAACUM As Double = 0

                    Dim SEMAANTERIOR As Integer

                    Dim mCTHTotales As New CLS_TIEMPoEXTRA_COLLECTION

                    Dim mSEMANALHr As CLS_TIEMPoEXTRA

                    ' First pass: folds the records into one total per week, keyed by the week
                    ' number as text. It assumes records of the same week arrive next to each
                    ' other. A week that reappears after another week gets a fresh object and is
                    ' added again under the same key. SEMAANTERIOR starts at 0, so a first record
                    ' whose Semana is 0 takes the lookup branch against the still empty
                    ' collection.
                    For Each mCTHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        If mCTHrs.Semana <> SEMAANTERIOR Then
                            mSEMANALHr = New CLS_TIEMPoEXTRA
                            mSEMANALHr.ClaveConcepto = mCTHrs.Semana.ToString
                        Else
                            mSEMANALHr = mCTHTotales.Item(mCTHrs.Semana.ToString)
                        End If

                        With mSEMANALHr
                            .DescansoActuales += mCTHrs.DescansoActuales
                            .DescansoAnteriores += mCTHrs.DescansoAnteriores
                            .DescansoTotal += mCTHrs.DescansoTotal
                            .FestivoActual += mCTHrs.FestivoActual
                            .FestivoAnteriores += mCTHrs.FestivoAnteriores
                            .FestivoTotal += mCTHrs.FestivoTotal
                            .HorasExtraActuales += mCTHrs.HorasExtraActuales
                            .HorasExtraAnteriores += mCTHrs.HorasExtraAnteriores
                            .HorasExtraTotales += mCTHrs.HorasExtraTotales
                            'totales 
                        End With
                        mSEMANALHr.ClavePeriodo = mCTHrs.ClavePeriodo
                        mSEMANALHr.Semana = mCTHrs.Semana
                        ' A new weekly object is added only once, after its first record has been
                        ' summed into it. Later records of that week modify the same instance in
                        ' place.
                        If mCTHrs.Semana <> SEMAANTERIOR Then mCTHTotales.Add(mSEMANALHr)
                        SEMAANTERIOR = mCTHrs.Semana
                    Next

                    ' Second pass: prices each weekly total. Double hours, triple hours, worked
                    ' holidays and worked rest days are processed in that order, and each passes
                    ' the growing EXTRAACUM to the next.
                    For Each mCTHrs As CLS_TIEMPoEXTRA In mCTHTotales

                        ' HEXT180 is 1, so the double-hour limit HEXT180Hrs is 9 and every helper
                        ' gets nExentos = 1.
                        Dim HEXT180 As Double = 1
                        Dim HEXT180Hrs As Integer = 9 * HEXT180
                        With mCTHrs
                            ' The first 9 actual overtime hours of the week are double and the
                            ' rest are triple. For example, 12 hours give 9 double and 3 triple,
                            ' and 7 hours give 7 double and 0 triple. Both fields are added with
                            ' +=, so they build on any value already in the weekly object.
                            .HorasExtraDobles += IIf(mCTHrs.HorasExtraActuales >= HEXT180Hrs, HEXT180Hrs, mCTHrs.HorasExtraActuales)
                            .HorasExtraTriples += IIf(mCTHrs.HorasExtraActuales >= HEXT180Hrs, mCTHrs.HorasExtraActuales - HEXT180Hrs, 0)
                        End With

                        ' The pricing for the week is skipped as a whole when this flag is set, so
                        ' neither caps nor totals are added for it.
                        If Not mSEMANALHr.IsSemanaTrunca Then

                            ' The returned array holds the full amount in index 0, the exempt part
                            ' in 1, the taxable part in 2 and the running exempt total in 3. If
                            ' the helper fails it returns Nothing, and indexing it raises an error
                            ' caught by this routine's own handler.
                            Dim SUELDO_EXT As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCTHrs.HorasExtraDobles, 0, HEXT180, EXTRAACUM)

                            ' Once the With mCTHrs block has ended, .Item again refers to
                            ' mCONCEPTOS. Only the taxable part goes to PGR1, while the exempt
                            ' part goes to EX10 and to Exento, so Gravado keeps Total minus the
                            ' accumulated exemption.
                            .Item("10").Cap1 = .Item("10").Cap1 + mCTHrs.HorasExtraDobles
                            .Item("10").Total = .Item("10").Total + SUELDO_EXT(0)
                            .Item("EX10").Total = .Item("EX10").Total + SUELDO_EXT(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + SUELDO_EXT(2)
                            .Item("10").Exento = .Item("10").Exento + SUELDO_EXT(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            EXTRAACUM += SUELDO_EXT(3)
                            'horas los siguientes



                            Dim SUELDO_EXT3 As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCTHrs.HorasExtraTriples)

                            .Item("11").Cap1 = .Item("11").Cap1 + mCTHrs.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + SUELDO_EXT3(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + SUELDO_EXT3(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            ' Worked holidays use the same split as double hours, except that the
                            ' helper recomputes its own exempt cap from the number of days.
                            Dim SUELDO_COMPENSA_F_ As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCTHrs.FestivoActual, 0, HEXT180, EXTRAACUM)
                            .Item("17").Cap1 = .Item("17").Cap1 + mCTHrs.FestivoActual
                            .Item("17").Total = .Item("17").Total + SUELDO_COMPENSA_F_(0)
                            .Item("EX17").Total = .Item("EX17").Total + SUELDO_COMPENSA_F_(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + SUELDO_COMPENSA_F_(2)
                            .Item("17").Exento = .Item("17").Exento + SUELDO_COMPENSA_F_(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            EXTRAACUM += SUELDO_COMPENSA_F_(3)

                            ' Worked rest days are split the same way. They receive the nExentos
                            ' of 1 passed here and also share EXTRAACUM.
                            Dim SUELDO_COMPENSA_D_ As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCTHrs.DescansoActuales, 0, HEXT180, EXTRAACUM)
                            .Item("18").Cap1 = .Item("18").Cap1 + mCTHrs.DescansoActuales
                            .Item("18").Total = .Item("18").Total + SUELDO_COMPENSA_D_(0)
                            .Item("EX18").Total = .Item("EX18").Total + SUELDO_COMPENSA_D_(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + SUELDO_COMPENSA_D_(2)
                            .Item("18").Exento = .Item("18").Exento + SUELDO_COMPENSA_D_(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            EXTRAACUM += SUELDO_COMPENSA_D_(3)


                        End If
                    Next
                    ' EXEN receives the exempt totals only after all weeks are processed. Concept
                    ' 11 contributes nothing, and any EX17 or EX18 value set before this routine
                    ' is included too.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours at three times one eighth of the daily wage per hour. SueldoDiario = 200
    ''' and 3 hours give 225. Index 0 and index 2 carry the same amount, and the other slots stay 0
    ''' because no part is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Montod(3) As Double
        Try
            With mTRABAJADOR
                ' Zero or negative hours return the all-zero array.
                If Horas > 0 Then
                    Montod(0) = .SueldoDiario / 8 * 3 * Horas
                    Montod(2) = Montod(0)
                    Montod(2) = Montod(0)
                End If
                Return Montod
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            ' On error, control jumps to the label and leaves the function without a Return, so
            ' the caller gets Nothing.
            GoTo ExitHandler
        End Try
    Exit Function
ExitHandler:
    End Function

    ''' <summary>
    ''' Prices double hours at two times one eighth of the daily wage per hour and splits the amount
    ''' into exempt and taxable parts under a cap of SalarioMinimo * 5 * nExentos. The cap is
    ''' lowered by the exempt amount already used, which arrives as AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim Montod(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim SalarioMinimo As Double = 0
                        Dim MontoExento As Double
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' With nExentos = 1 and a minimum of 100, the cap is 500.
                        MontoExento = SalarioMinimo * 5 * nExentos
                        Montod(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' A worker at or below the minimum gets the whole amount exempt and index
                        ' 2 stays 0. Otherwise half is exempt up to the cap. For example,
                        ' SueldoDiario = 200 and 9 hours give 450, of which 225 is exempt and 225
                        ' taxable.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Montod(1) = Montod(0)
                            Montod(3) = Montod(0)
                        ElseIf Montod(0) / 2 <= MontoExento Then
                            Montod(1) = Montod(0) / 2
                            Montod(2) = Montod(0) / 2
                            Montod(3) = Montod(0) / 2
                        Else
                            Montod(1) = MontoExento
                            Montod(2) = Montod(0) - MontoExento
                            Montod(3) = MontoExento
                        End If
                        ' The running exempt total may not pass the cap. With AcumEx = 400 and a
                        ' new exempt 225, 625 exceeds 500, so exempt becomes 100, taxable becomes
                        ' 350 and index 3 is clamped to 500. With AcumEx = 0, index 3 becomes 225.
                        If AcumEx + Montod(3) > MontoExento Then
                            Montod(1) = MontoExento - AcumEx
                            ' Once AcumEx alone is above the cap, no part is exempt and the whole
                            ' amount is taxable.
                            If Montod(1) < 0 Then Montod(1) = 0
                            Montod(2) = Montod(0) - Montod(1)
                            Montod(3) = MontoExento
                        Else
                            Montod(3) = AcumEx + Montod(3)
                        End If
                    End If
                    Return Montod
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            GoTo ExitHandler
        End Try
    Exit Function
ExitHandler:
    End Function

    ''' <summary>
    ''' Same split as the double-hour helper, but the amount is two full daily wages per day. Dias =
    ''' 1.5 and SueldoDiario = 200 give 600, so 300 is exempt if the cap allows it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Montod(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = 0
                        Dim MontoExento As Double
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MontoExento = SalarioMinimo * 5 * nExentos
                        Montod(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Montod(1) = Montod(0)
                            Montod(3) = Montod(0)
                        ElseIf Montod(0) / 2 <= MontoExento Then
                            Montod(1) = Montod(0) / 2
                            Montod(2) = Montod(0) / 2
                            Montod(3) = Montod(0) / 2
                        Else
                            Montod(1) = MontoExento
                            Montod(2) = Montod(0) - MontoExento
                            Montod(3) = MontoExento
                        End If
                        ' The same capping against AcumEx as for double hours, so exemptions
                        ' already taken by double hours and holidays reduce what is left here.
                        If AcumEx + Montod(3) > MontoExento Then
                            Montod(1) = MontoExento - AcumEx
                            If Montod(1) < 0 Then Montod(1) = 0
                            Montod(2) = Montod(0) - Montod(1)
                            Montod(3) = MontoExento
                        Else
                            Montod(3) = AcumEx + Montod(3)
                        End If
                    End If
                    Return Montod
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            GoTo ExitHandler
        End Try
    Exit Function
ExitHandler:
    End Function


    ''' <summary>
    ''' Same split for worked holidays, two daily wages per day, except that the nExentos argument
    ''' is replaced below.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Montod(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = 0
                        Dim MontoExento As Double
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' nExentos becomes the number of days rounded up: Fix(CDec(Dias))
                        ' truncates it, and any fractional part adds one more. For example, 2.5
                        ' days give 3, 2 days give 2 and 0.2 days give 1, so the cap here grows
                        ' with the days worked.
                        nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                        MontoExento = SalarioMinimo * 5 * nExentos
                        Montod(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            Montod(1) = Montod(0)
                            Montod(3) = Montod(0)
                        ElseIf Montod(0) / 2 <= MontoExento Then
                            Montod(1) = Montod(0) / 2
                            Montod(2) = Montod(0) / 2
                            Montod(3) = Montod(0) / 2
                        Else
                            Montod(1) = MontoExento
                            Montod(2) = Montod(0) - MontoExento
                            Montod(3) = MontoExento
                        End If
                        ' The capping still uses the cap computed for these days alone, compared
                        ' against the shared AcumEx.
                        If AcumEx + Montod(3) > MontoExento Then
                            Montod(1) = MontoExento - AcumEx
                            If Montod(1) < 0 Then Montod(1) = 0
                            Montod(2) = Montod(0) - Montod(1)
                            Montod(3) = MontoExento
                        Else
                            Montod(3) = AcumEx + Montod(3)
                        End If
                    End If
                    Return Montod
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            GoTo ExitHandler
        End Try
    Exit Function
ExitHandler:
    End Function

    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is taken as a ready-made amount, not as a count of days.
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A nonzero Cap1 is priced in daily wages. Cap2 is then added to whatever
                    ' Total holds, so with Cap1 = 0 the stored Total grows by Cap2 on every call.
                    ' Cap1 = 2, SueldoDiario = 200 and Cap2 = 100 give 500.
                    If Not .Item("12").Cap1 = 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("12").Total = .Item("12").Total + .Item("12").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same rule as concept 12: a nonzero Cap1 counts daily wages, then Cap2 is
                    ' added on top of the current Total.
                    If Not .Item("13").Cap1 = 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("13").Total = .Item("13").Total + .Item("13").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is the taxable amount and Cap2 the exempt one. Both locals start at 0, so a
                ' zero capture leaves its part at 0.
                Dim EXENTO As Double
                Dim GRAVADO As Double
                If .Item("14").Cap1 <> 0 Then
                    GRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    EXENTO = .Item("14").Cap2
                End If

                .Item("14").Total = GRAVADO + EXENTO
                ' Unlike most concepts, only the taxable part goes to PGR1, while the exempt part
                ' goes straight to EXEN. Cap1 = 300 and Cap2 = 100 give Total 400, with 300 in
                ' PGR1 and 100 in EXEN.
                .Item("PGR1").Total = .Item("PGR1").Total + GRAVADO
                .Item("EXEN").Total = .Item("EXEN").Total + EXENTO
                .Item("14").Exento = EXENTO

                .Item("14").Gravado = GRAVADO

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Every branch yields Cap1 * 2 * SueldoDiario, since a zero Cap1 gives 0 either
                ' way. Total therefore ends as that product plus Cap2.
                If .Item("15").Capturado = True Then

                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                .Item("15").Total = .Item("15").Total + .Item("15").Cap2

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Same rule as concept 12: a nonzero Cap1 counts daily wages, and Cap2
                    ' accumulates onto the current Total.
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("16").Total = .Item("16").Total + .Item("16").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is copied as the amount and is fully taxable.
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try

    End Function

    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is copied as the amount and is fully taxable.
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The value held here is the minimum wage itself. The caps below are 5 or
                        ' 10 times it.
                        Dim MontoExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Each day is worth two daily wages plus Cap2. The full total goes to
                        ' PGR1, unlike in p_10_HORAS_EXTRAS_, where only the taxable part is
                        ' added.
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total
                        .Item("17").Exento = 0
                        ' Fewer than 2 days allow up to 5 minimum wages exempt, otherwise up to
                        ' 10, and the exemption is at most half the total. For example, Cap1 = 3,
                        ' SueldoDiario = 400 and a minimum of 100 give Total 2400, half 1200,
                        ' capped at 1000, so Gravado is 1400.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > MontoExento * 5 Then
                                .Item("17").Exento = MontoExento * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > MontoExento * 10 Then
                                .Item("17").Exento = MontoExento * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 is overwritten here rather than accumulated, and EXEN is not
                        ' updated by this routine.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The value held here is the minimum wage itself. The caps below are 5 or
                        ' 10 times it.
                        Dim MontoExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total

                        .Item("18").Exento = 0

                        ' Same rule as concept 17. For example, Cap1 = 1, SueldoDiario = 200 and a
                        ' minimum of 100 give Total 400, half 200 under the 500 cap, so 200 is
                        ' exempt and 200 taxable.
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > MontoExento * 5 Then
                                .Item("18").Exento = MontoExento * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > MontoExento * 10 Then
                                .Item("18").Exento = MontoExento * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If
                        ' EX18 is overwritten, not added to, and EXEN is left for a later step.
                        .Item("EX18").Total = .Item("18").Exento

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function


End Class
