' Computes a worker's payroll earnings concepts for one period. Each method reads captured fields
' (Cap1, Cap2, Capturado) from entries of a shared concepts collection keyed by code, writes
' Total, Exento and Gravado back into them, and accumulates into the aggregate entries PGR1 and
' EXEN. p_10_HORAS_EXTRAS_ first groups overtime rows by week and then prices each week through
' private helpers. Each helper returns an array of gross, exempt and taxable amounts, with
' exemption caps taken as multiples of the minimum wage from GetSalarioMinimo_. Aggregates are
' added with +=, so each call adds again, and several entries (EX17, EX18) are written by more
' than one method, making the call order matter. Errors are shown in a message box and swallowed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_RSA
    Implements I_FORMULARIO

#Region " PERCEPCIONES "

#Region " SUELDO DIARIO / TIEMPO VARIABLE"

    ' 02
    ' 03
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' When the entry is flagged as captured, Total becomes Cap1 days at double the daily wage
        ' plus the flat Cap2. For example, Cap1 1.5, SueldoDiario 300 and Cap2 50 give 1.5 × 600 +
        ' 50 = 950. When it is not captured, Total keeps whatever it already held, and that value
        ' is still added to PGR1. The whole amount is treated as taxable.
        Try

            With mCONCEPTOS

                If .Item("08").Capturado = True Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)) + .Item("08").Cap2
                End If

                'TOTAL DE PERCEPCIONES
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total

                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            ' Any failure, such as a missing key, is reported in a message box and swallowed. The
            ' function returns Nothing, and updates made before the failure stay in the
            ' collection.
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function


    ' 05 Se omitió
    ' 06 Se omitió


    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        ' Without overtime rows the method leaves every concept untouched, including the three
        ' totals it would otherwise reset.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try

            Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Rollo1 As CLS_TIEMPoEXTRA

            ' Only these three totals are cleared. Cap1, Exento and the 17, 18, EX17 and EX18
            ' entries are accumulated with += below, so they add onto whatever earlier code left
            ' in them.
            mConceptos1.Item("10").Total = 0.0
            mConceptos1.Item("EX10").Total = 0.0
            mConceptos1.Item("11").Total = 0.0

            ' Semana starts at zero and then always holds the week of the previous row, which is
            ' how a change of week is detected.
            Dim Semana As Integer


            'organizarlo por semanas
            Dim mConceptosHrs_ As New CLS_TIEMPoEXTRA_COLLECTION
            ' Grouping folds consecutive rows that share a week into one entry, so rows of one
            ' week are merged only when they arrive next to each other. The week number as text is
            ' the key used to find the running entry again.
            For Each mConceptoHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                If Not mConceptoHrs.Semana = Semana Then
                    Rollo1 = New CLS_TIEMPoEXTRA
                    Rollo1.ClaveConcepto = mConceptoHrs.Semana.ToString
                Else
                    Rollo1 = mConceptosHrs_.Item(mConceptoHrs.Semana.ToString)
                End If

                ' Every actual, previous and total counter is summed into the week's entry.
                ' ClavePeriodo and Semana end up holding the values of the last row of that week.
                With Rollo1

                    .DescansoActuales += mConceptoHrs.DescansoActuales

                    .DescansoAnteriores += mConceptoHrs.DescansoAnteriores

                    .DescansoTotal += mConceptoHrs.DescansoTotal

                    .FestivoActual += mConceptoHrs.FestivoActual

                    .FestivoAnteriores += mConceptoHrs.FestivoAnteriores

                    .FestivoTotal += mConceptoHrs.FestivoTotal

                    .HorasExtraActuales += mConceptoHrs.HorasExtraActuales

                    .HorasExtraAnteriores += mConceptoHrs.HorasExtraAnteriores

                    .HorasExtraTotales += mConceptoHrs.HorasExtraTotales

                    Rollo1.ClavePeriodo = mConceptoHrs.ClavePeriodo

                    Rollo1.Semana = mConceptoHrs.Semana

                End With


                mConceptosHrs_.Add(Rollo1)

                Semana = mConceptoHrs.Semana

            Next


            ' Each weekly entry is split and priced separately, so the nine-hour double-rate limit
            ' applies per week, not per period.
            For Each mConceptoHrs As CLS_TIEMPoEXTRA In mConceptosHrs_

                ' nExentos is not read. RegPat, which is 1, is what reaches the helpers' nExentos
                ' parameter, making the cap for double time and rest days five minimum wages.
                Dim nExentos As Integer = 9
                Dim RegPat As Double = 1


                'Para tiempo extra
                mConceptoHrs.HorasExtraDobles += IIf(mConceptoHrs.HorasExtraActuales >= 9.0, 9, mConceptoHrs.HorasExtraActuales)

                ' Hours up to nine count as double and the rest as triple, added to the entry's
                ' counters. For example, 12 actual hours give 9 double and 3 triple, while 6 give
                ' 6 and 0.
                mConceptoHrs.HorasExtraTriples += IIf(mConceptoHrs.HorasExtraActuales >= 9.0, mConceptoHrs.HorasExtraActuales - 9.0, 0)

                ' Pricing happens only when IsSemanaTrunca is false. Otherwise the split hours
                ' stay on the entry, but nothing reaches the concepts.
                If Not Rollo1.IsSemanaTrunca Then

                    'SE PUEDE OMITIR EL CONTRATO
                    Dim dv_HORAS_EXTRAS_DOBLES_ As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mConceptoHrs.HorasExtraDobles, 0.0, RegPat)
                    mConceptos1.Item("10").Cap1 += mConceptoHrs.HorasExtraDobles
                    ' Each helper returns gross, exempt and taxable amounts in slots 0, 1 and 2.
                    ' Gross goes to the concept Total, exempt to its EX counterpart and to Exento,
                    ' and taxable to PGR1. Gravado is recomputed from the running sums after each
                    ' week.
                    mConceptos1.Item("10").Total += dv_HORAS_EXTRAS_DOBLES_(0)
                    mConceptos1.Item("EX10").Total += dv_HORAS_EXTRAS_DOBLES_(1)
                    mConceptos1.Item("PGR1").Total += dv_HORAS_EXTRAS_DOBLES_(2)
                    mConceptos1.Item("10").Exento += dv_HORAS_EXTRAS_DOBLES_(1)
                    mConceptos1.Item("10").Gravado = mConceptos1.Item("10").Total - mConceptos1.Item("10").Exento

                    ' Triple hours have no exempt part: the helper leaves slot 1 at zero and puts
                    ' the whole gross into slot 2, which goes to PGR1.
                    Dim dv_HORAS_EXTRAS_TRIPLES_ As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mConceptoHrs.HorasExtraTriples)
                    mConceptos1.Item("11").Cap1 += mConceptoHrs.HorasExtraTriples
                    mConceptos1.Item("11").Total += dv_HORAS_EXTRAS_TRIPLES_(0)
                    mConceptos1.Item("PGR1").Total += dv_HORAS_EXTRAS_TRIPLES_(2)
                    mConceptos1.Item("11").Exento = 0.0
                    mConceptos1.Item("11").Gravado = mConceptos1.Item("11").Total - mConceptos1.Item("11").Exento

                    ' Holiday days use SUB_FESTIVO_, which ignores the 1 passed here and derives
                    ' its own cap from the number of days.
                    Dim dv_FESTIVO_ As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mConceptoHrs.FestivoActual, 0.0, RegPat)
                    mConceptos1.Item("17").Cap1 += mConceptoHrs.FestivoActual
                    mConceptos1.Item("17").Total += dv_FESTIVO_(0)
                    mConceptos1.Item("EX17").Total += dv_FESTIVO_(1)
                    mConceptos1.Item("PGR1").Total += dv_FESTIVO_(2)
                    mConceptos1.Item("17").Exento += dv_FESTIVO_(1)
                    mConceptos1.Item("17").Gravado = mConceptos1.Item("17").Total - mConceptos1.Item("17").Exento


                    'Para Descanso
                    Dim dv_DESCANSO_ As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mConceptoHrs.DescansoActuales, 0.0, RegPat)
                    mConceptos1.Item("18").Cap1 += mConceptoHrs.DescansoActuales
                    mConceptos1.Item("18").Total += dv_DESCANSO_(0)
                    mConceptos1.Item("EX18").Total += dv_DESCANSO_(1)
                    mConceptos1.Item("PGR1").Total += dv_DESCANSO_(2)
                    mConceptos1.Item("18").Exento += dv_DESCANSO_(1)
                    mConceptos1.Item("18").Gravado = mConceptos1.Item("18").Total - mConceptos1.Item("18").Exento

                End If

            Next

            ' EXEN receives the period's exempt sums once, after all weeks. EX17 and EX18 are also
            ' overwritten by p_17 and p_18, so the amounts added here depend on which of those ran
            ' before.
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX10").Total
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX17").Total
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX18").Total


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try


    End Function

    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' mRESULTADO(3) has four slots, 0 to 3. Slot 0 holds gross and slot 2 the amount added to
        ' PGR1; slot 3 is never written by these helpers.
        Dim mRESULTADO(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0.0 Then
                    ' The hourly wage is the daily wage over an eight-hour day, tripled. For
                    ' example, SueldoDiario 400 and 2 hours give 400 / 8 × 3 × 2 = 300. With zero
                    ' or negative hours the array stays all zeros.
                    mRESULTADO(0) = .SueldoDiario / 8.0 * 3.0 * Horas
                    mRESULTADO(2) = mRESULTADO(0)
                    mRESULTADO(2) = mRESULTADO(0)
                End If

            End With

            ' If an exception occurs before this assignment, the function returns Nothing, so
            ' p_10's indexing of the result fails and lands in p_10's own handler.
            SUB_HORAS_EXTRAS_TRIPLES_01_ = mRESULTADO

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer) As Double()

        Dim mRESULTADO(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0.0 Then

                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The exempt cap is five minimum wages per unit of nExentos. With nExentos 1
                    ' and SalMin 200 it is 1000.
                    Dim MontoExento As Double = SalMin * 5.0 * nExentos

                    ' Double time is the daily wage over eight hours, times two, per hour.
                    mRESULTADO(0) = .SueldoDiario / 8.0 * 2.0 * Horas

                    ' Workers earning at most the minimum wage have the whole amount exempt, and
                    ' slot 2 stays zero. Above it, half the gross is exempt up to the cap. For
                    ' example, SueldoDiario 400, SalMin 200 and 9 hours give gross 900; half is
                    ' 450, within 1000, so 450 is exempt and 450 taxable. With 30 hours the gross
                    ' is 3000; half is 1500, over the cap, so 1000 is exempt and 2000 taxable.
                    If .SueldoDiario <= SalMin Then

                        mRESULTADO(1) = mRESULTADO(0)

                    Else

                        If mRESULTADO(0) / 2.0 <= MontoExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2.0
                            mRESULTADO(2) = mRESULTADO(0) / 2.0
                        Else
                            mRESULTADO(1) = MontoExento
                            mRESULTADO(2) = mRESULTADO(0) - MontoExento
                        End If

                    End If

                End If

            End With

            SUB_HORAS_EXTRAS_DOBLES_P_ = mRESULTADO

        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try

    End Function

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Dias As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Double) As Double()

        Dim mRESULTADO(3) As Double

        Try

            With mTRABAJADOR

                If Dias > 0.0 Then

                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim MontoExento As Double = SalMin * 5.0 * nExentos

                    ' Rest days pay twice the daily wage per day, without the eight-hour division.
                    ' For example, SueldoDiario 400 and 1 day give 800. With SalMin 200 and
                    ' nExentos 1, half of that (400) is within the 1000 cap, so 400 is exempt and
                    ' 400 taxable.
                    mRESULTADO(0) = .SueldoDiario * 2.0 * Dias

                    'Exento domingo
                    If .SueldoDiario <= SalMin Then

                        mRESULTADO(1) = mRESULTADO(0)

                    Else

                        If mRESULTADO(0) / 2.0 <= MontoExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2.0
                            mRESULTADO(2) = mRESULTADO(0) / 2.0
                        Else
                            mRESULTADO(1) = MontoExento
                            mRESULTADO(2) = mRESULTADO(0) - MontoExento
                        End If

                    End If

                End If

            End With

            SUB_DESCANSO_ = mRESULTADO

        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try

    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Dias As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Double) As Double()

        Dim mRESULTADO(3) As Double

        Try

            With mTRABAJADOR

                If Dias > 0.0 Then

                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos is replaced by the day count rounded up, so the cap grows with the
                    ' days. For example, 2.5 days give 3 and, with SalMin 200, a cap of 200 × 5 ×
                    ' 3 = 3000. Whole day counts stay as they are, and Decimal.Truncate receives
                    ' the Double through implicit conversion.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Dim MontoExento As Double = SalMin * 5.0 * nExentos

                    mRESULTADO(0) = .SueldoDiario * 2.0 * Dias

                    'Exento domingo
                    If .SueldoDiario <= SalMin Then

                        ' This is the same split as the other helpers: everything is exempt at or
                        ' below the minimum wage, otherwise half the gross up to the day-based
                        ' cap.
                        mRESULTADO(1) = mRESULTADO(0)

                    Else

                        If mRESULTADO(0) / 2.0 <= MontoExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2.0
                            mRESULTADO(2) = mRESULTADO(0) / 2.0
                        Else
                            mRESULTADO(1) = MontoExento
                            mRESULTADO(2) = mRESULTADO(0) - MontoExento
                        End If

                    End If

                End If

            End With

            SUB_FESTIVO_ = mRESULTADO

        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try

    End Function

    Public Function p_10A_HorasDobles(
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Captured double hours are entered as an amount, not hours: Cap1 is copied
                ' straight into Total and all of it is taxable. Uncaptured entries keep their
                ' existing Total, which is still added to PGR1.
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total

                .Item("10A").Exento = 0.0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ' No hay 11
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRAB1 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                ' Cap1 is a number of days priced at the daily wage, and then the flat Cap2 is
                ' added. For example, Cap1 2, SueldoDiario 250 and Cap2 100 give 600. When Cap1 is
                ' zero, Total is not reset, so Cap2 is added onto whatever Total already held and
                ' repeated calls keep growing it.
                If Not .Item("12").Cap1 = 0.0 Then
                    .Item("12").Total = (.Item("12").Cap1 * mTRAB1.SueldoDiario)
                End If

                .Item("12").Total += .Item("12").Cap2

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0.0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mTRAB1 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                ' This is the same computation as p_12 on entry 13: days times the daily wage plus
                ' Cap2, with Total left in place when Cap1 is zero, and the full amount taxable.
                If Not .Item("13").Cap1 = 0.0 Then
                    .Item("13").Total = (.Item("13").Cap1 * mTRAB1.SueldoDiario)
                End If

                .Item("13").Total += .Item("13").Cap2

                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0.0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                Dim mTOTAL As Double = 0.0
                Dim mEXENTO As Double = 0.0


                ' By what the code does, Cap1 is the taxable part and Cap2 the exempt part. For
                ' example, Cap1 1000 and Cap2 200 give Total 1200, PGR1 +1000, EXEN +200, Exento
                ' 200 and Gravado 1000. A zero field contributes zero.
                If Not .Item("14").Cap1 = 0.0 Then
                    mEXENTO = .Item("14").Cap1
                End If

                If Not .Item("14").Cap2 = 0.0 Then
                    mTOTAL = .Item("14").Cap2
                End If

                .Item("14").Total = mEXENTO + mTOTAL

                .Item("PGR1").Total += mEXENTO
                .Item("EXEN").Total += mTOTAL

                .Item("14").Exento = mTOTAL
                .Item("14").Gravado = mEXENTO

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Whichever branch runs, Total is reset to Cap1 × SueldoDiario × 2, which is zero
                ' when Cap1 is zero. Unlike p_12, a repeated call therefore does not grow it. For
                ' example, Cap1 1, SueldoDiario 300 and Cap2 50 give 650.
                If .Item("15").Capturado = True Then

                    If Not .Item("15").Cap1 = 0.0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0))
                    Else
                        .Item("15").Total = 0.0
                    End If

                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0))
                End If

                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0.0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRAB1 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                ' This follows the same days-times-wage plus Cap2 rule as p_12, on entry 16,
                ' including keeping the old Total when Cap1 is zero.
                If Not .Item("16").Cap1 = 0.0 Then
                    .Item("16").Total = (.Item("16").Cap1 * mTRAB1.SueldoDiario)
                End If

                .Item("16").Total += .Item("16").Cap2

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0.0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try


    End Function

    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRAB1 As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                ' Cap1 is taken as an amount and overwrites Total on each call; all of it is
                ' taxable.
                .Item("16A").Total = .Item("16A").Cap1

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0.0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try


    End Function

    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRAB1 As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                ' As in p_16A, Cap1 is an amount copied into Total, and the whole of it is
                ' taxable.
                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0.0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The minimum wage fetched here sets both exemption caps below.
            Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            'double veces sueldo
            mConceptos1.Item("17").Total = mConceptos1.Item("17").Cap1 * mTra.SueldoDiario * 2.0 + mConceptos1.Item("17").Cap2

            ' Total is Cap1 days at twice the daily wage plus Cap2. Unlike p_10, the full Total,
            ' exempt part included, is added to PGR1, and this method does not touch EXEN.
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("17").Total

            mConceptos1.Item("17").Exento = 0.0

            ' Half of Total is exempt, capped at five minimum wages below two days and ten from
            ' two days up. For example, with SalMin 200, Cap1 1 and SueldoDiario 400 give Total
            ' 800 and exempt 400. Cap1 3 and SueldoDiario 800 give Total 4800; half is 2400, over
            ' the 2000 cap, so 2000 is exempt.
            If mConceptos1.Item("17").Cap1 < 2 Then

                'menos de una vez
                If (mConceptos1.Item("17").Total / 2.0) > SalMin * 5 Then
                    mConceptos1.Item("17").Exento = SalMin * 5
                Else
                    mConceptos1.Item("17").Exento = mConceptos1.Item("17").Total / 2.0
                End If

            Else
                If (mConceptos1.Item("17").Total / 2.0) > SalMin * 10 Then
                    mConceptos1.Item("17").Exento = SalMin * 10
                Else
                    mConceptos1.Item("17").Exento = mConceptos1.Item("17").Total / 2.0
                End If
            End If

            ' EX17 is overwritten, not added to, so it replaces anything p_10 accumulated there
            ' before.
            mConceptos1.Item("EX17").Total = mConceptos1.Item("17").Exento

            mConceptos1.Item("17").Gravado = mConceptos1.Item("17").Total - mConceptos1.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try


    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            'double veces sueldo
            mConceptos1.Item("18").Total = mConceptos1.Item("18").Cap1 * mTra.SueldoDiario * 2.0 + mConceptos1.Item("18").Cap2

            mConceptos1.Item("PGR1").Total += mConceptos1.Item("18").Total

            mConceptos1.Item("18").Exento = 0.0
            ' The same rules as p_17 apply to entries 18 and EX18: double pay per day plus Cap2,
            ' the full Total into PGR1, and half exempt up to five or ten minimum wages depending
            ' on whether Cap1 is below two.
            If mConceptos1.Item("18").Cap1 < 2 Then

                'menos de una vez
                If (mConceptos1.Item("18").Total / 2.0) > SalMin * 5 Then
                    mConceptos1.Item("18").Exento = SalMin * 5
                Else
                    mConceptos1.Item("18").Exento = mConceptos1.Item("18").Total / 2.0
                End If

            Else
                If (mConceptos1.Item("18").Total / 2.0) > SalMin * 10 Then
                    mConceptos1.Item("18").Exento = SalMin * 10
                Else
                    mConceptos1.Item("18").Exento = mConceptos1.Item("18").Total / 2.0
                End If
            End If

            ' EX18 is overwritten here, replacing any amount p_10 accumulated into it.
            mConceptos1.Item("EX18").Total = mConceptos1.Item("18").Exento

            mConceptos1.Item("18").Gravado = mConceptos1.Item("18").Total - mConceptos1.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Nothing is priced unless a day count is entered or the entry is flagged as captured.
            ' Even then, the final EXEN line still adds whatever EX19 already holds.
            If Not mConceptos1.Item("19").Cap1 = 0 Or
                Not mConceptos1.Item("19").Cap2 = 0 Or
                mConceptos1.Item("19").Capturado = True Then

                ' Cap2 takes precedence over Cap1 and skips the exclusion checks below. Total is
                ' days × daily wage × gPARAMS02.PrimaDominical, and the exemption is one minimum
                ' wage per day. For example, with a factor of 0.25, SalMin 200 and Cap2 2,
                ' SueldoDiario 400 gives 200, all exempt. SueldoDiario 2000 gives 1000, of which
                ' 400 is exempt and 600 goes to PGR1.
                If Not mConceptos1.Item("19").Cap2 = 0 Then
                    mConceptos1.Item("19").Total = mConceptos1.Item("19").Cap2 * mTra.SueldoDiario * gPARAMS02.PrimaDominical
                    '<CALCULO DE EXENTO CUANDO ES MANUAL>'
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    If mConceptos1.Item("19").Total > SalMin * mConceptos1.Item("19").Cap2 Then
                        mConceptos1.Item("EX19").Total = SalMin * mConceptos1.Item("19").Cap2
                        mConceptos1.Item("PGR1").Total += _
                        mConceptos1.Item("19").Total - (SalMin * mConceptos1.Item("19").Cap2)
                        mConceptos1.Item("19").Exento = SalMin * mConceptos1.Item("19").Cap2
                        mConceptos1.Item("19").Gravado = mConceptos1.Item("19").Total - _
                        mConceptos1.Item("19").Exento
                    Else
                        ' Fully exempt amounts add nothing to PGR1.
                        mConceptos1.Item("EX19").Total = mConceptos1.Item("19").Total
                        mConceptos1.Item("19").Exento = mConceptos1.Item("19").Total
                        mConceptos1.Item("19").Gravado = mConceptos1.Item("19").Total - _
                        mConceptos1.Item("19").Exento
                    End If
                Else
                    If Not mConceptos1.Item("19").Cap1 = 0 Then

                        ' Worker type, department and post are each searched for in a parameter
                        ' string with InStr. InStr returns the match position, which counts as
                        ' True when nonzero, so a code found anywhere in the string excludes the
                        ' worker. Workers with Sunday as either rest day are excluded too. Each
                        ' Exit Function also skips the EXEN update at the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTra.TipoTrabajador.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTra.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTra.ClavePuesto.Trim) Then Exit Function
                        If mTra.Descanso1.Trim = "DOMINGO" Or mTra.Descanso2.Trim = "DOMINGO" Then Exit Function

                        ' This uses the same pricing and per-day minimum-wage exemption as the
                        ' Cap2 branch, counted with Cap1 days.
                        mConceptos1.Item("19").Total = mConceptos1.Item("19").Cap1 * mTra.SueldoDiario * gPARAMS02.PrimaDominical
                        '<CALCULO DE EXENTO CUANDO ES MANUAL>'
                        Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If mConceptos1.Item("19").Total > SalMin * mConceptos1.Item("19").Cap1 Then
                            mConceptos1.Item("EX19").Total = SalMin * mConceptos1.Item("19").Cap1
                            mConceptos1.Item("PGR1").Total += _
                            mConceptos1.Item("19").Total - (SalMin * mConceptos1.Item("19").Cap1)
                            mConceptos1.Item("19").Exento = SalMin * mConceptos1.Item("19").Cap1
                            mConceptos1.Item("19").Gravado = mConceptos1.Item("19").Total - _
                            mConceptos1.Item("19").Exento
                        Else
                            mConceptos1.Item("EX19").Total = mConceptos1.Item("19").Total
                            mConceptos1.Item("19").Exento = mConceptos1.Item("19").Total
                            mConceptos1.Item("19").Gravado = mConceptos1.Item("19").Total - _
                            mConceptos1.Item("19").Exento
                        End If
                    End If


                End If
            End If

            ' The exempt Sunday amount reaches the aggregate here, just as p_10 adds EX10, EX17
            ' and EX18 after its weekly loop.
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

#End Region

#End Region

End Class
