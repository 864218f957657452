' Computes individual payroll concepts for one worker in one period by writing Total, Exento and
' Gravado on entries of a shared concept collection keyed by code. The taxable part of each
' concept is added to PGR1, and exempt parts reach EXEN, so these running totals depend on each
' routine being run once per calculation. The overtime routine first merges time-extra records by
' week. It then splits each week's hours into double and triple, and passes hours and days to
' private helpers. Each helper returns gross, exempt, taxable and accumulated-exempt amounts,
' judged against ceilings of five minimum wages. Every routine catches its own exceptions and
' shows them in a message box, and the public routines return no computed value.
Imports LORVAVEX.ESPIRIT.CALCULO.PRC_FUNCIONES_GENERALES
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES_COMUNES

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


    '/////////////////////////////////////////////////////
    '
    '   p_06_Destajos
    '
    Public Function p_06_Destajos( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    ) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            ' Conceptos is the caller's collection, so every Total, Exento and Gravado assigned
            ' below changes the caller's concept objects directly.
            Conceptos = mCONCEPTOS
            ' The first non-zero capture wins: Cap1 = 0, Cap2 = 750, Cap3 = 900 gives Total 750.
            ' When all three are zero, Total keeps whatever value it already held, and that value
            ' is still added to PGR1.
            If Conceptos.Item("06").Cap1 <> 0 Then
                Conceptos.Item("06").Total = Conceptos.Item("06").Cap1
            ElseIf Conceptos.Item("06").Cap2 <> 0 Then
                Conceptos.Item("06").Total = Conceptos.Item("06").Cap2
            ElseIf Conceptos.Item("06").Cap3 <> 0 Then
                Conceptos.Item("06").Total = Conceptos.Item("06").Cap3
            End If

            ' mConcepto refers to the PGR1 entry itself, so adding to its Total updates the
            ' running taxable sum in the collection; each call adds this concept again.
            mConcepto = Conceptos.Item("PGR1")
            mConcepto.Total += Conceptos("06").Total

            ' Piecework is fully taxable: Exento is forced to zero so Gravado equals Total.
            Conceptos("06").Exento = 0
            Conceptos("06").Gravado = Conceptos("06").Total - Conceptos("06").Exento

        Catch ex As Exception
            ' On any exception the message is shown and the function returns Nothing; assignments
            ' made before the failure stay in place.
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function


    '/////////////////////////////////////////////////////
    '
    '   p_07_NivelacionPuesto
    '
    Public Function p_07_NivelacionPuesto( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    ) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            Conceptos = mCONCEPTOS
            ' Only captured concepts are recalculated. Cap1 counts days at the daily wage and Cap2
            ' is a fixed amount: Cap1 = 2, SueldoDiario = 300, Cap2 = 50 gives 650. An uncaptured
            ' 07 keeps its existing Total, which is still added to PGR1.
            If Conceptos.Item("07").Capturado Then
                Conceptos.Item("07").Total = (Conceptos.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + Conceptos.Item("07").Cap2
            End If

            mConcepto = Conceptos.Item("PGR1")
            mConcepto.Total += Conceptos("07").Total

            ' Fully taxable, so Gravado equals Total.
            Conceptos("07").Exento = 0
            Conceptos("07").Gravado = Conceptos("07").Total - Conceptos("07").Exento

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_08_DescDespensa
    '
    Public Function p_08_DescDespensa( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    ) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            Conceptos = mCONCEPTOS
            ' Days in Cap1 are paid at double the daily wage, plus the fixed Cap2: Cap1 = 1,
            ' SueldoDiario = 300, Cap2 = 40 gives 640.
            If Conceptos.Item("08").Capturado Then
                Conceptos.Item("08").Total = (Conceptos.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + Conceptos.Item("08").Cap2
            End If

            mConcepto = Conceptos.Item("PGR1")
            mConcepto.Total += Conceptos("08").Total

            Conceptos("08").Exento = 0
            Conceptos("08").Gravado = Conceptos("08").Total - Conceptos("08").Exento


        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function


    '/////////////////////////////////////////////////////
    '
    '   p_10_HORAS_EXTRAS
    '
    Public Overridable Function p_10_HORAS_EXTRAS_( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Monto As Double


        ' Without time-extra records, nothing is reset or computed and every overtime concept
        ' keeps its previous totals.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing

        Dim mRetHoras As Double()
        Dim mRetDescansos() As Double
        Dim mRetFestivos() As Double
        Dim mRetHoras_Fijas() As Double
        Dim mRetHoras_Triples() As Double

        Dim mAcumulado As Double
        Dim mConcepto As CLS_CONCEPTO

        Dim AcumExe As Double
        Dim Dias As Double
        Dim nExentos As Double
        Dim count As Integer
        Dim CantidadExento As Double, TotalAnt As Double, Diferencial As Integer

        Dim ExtrasActuales As Double
        Dim ExtrasAnteriores As Double

        Try
            Dim Periodo As CLS_PERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Dim SemanaAnt As Integer
            Dim Lista As CLS_TIEMPoEXTRA_COLLECTION
            Dim Semana As CLS_TIEMPoEXTRA
            Dim Horas_Trabajador As CLS_TIEMPoEXTRA
            Dim mSalarioMinimo As Double

            Periodo = mPERIODO


            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR


            ' These three start from zero because the week loop below only adds into them with +=.
            Conceptos("10").Total = 0
            Conceptos("EX10").Total = 0
            Conceptos("11").Total = 0

            AcumExe = 0
            ' Lista receives the per-week entries built by the first pass; the second pass works
            ' only on Lista.
            Lista = New CLS_TIEMPoEXTRA_COLLECTION
            count = 0
            ' First pass: records sharing a week number with the previous record are merged into
            ' one CLS_TIEMPoEXTRA keyed by the week as text, summing every hour and day counter.
            ' Only adjacent records merge, so the input is expected in week order. count ends as
            ' the number of input records, not the number of weeks.
            For Each Semana In mCONCEPTOSHrs
                count += 1
                If Semana.Semana <> SemanaAnt Then
                    Horas_Trabajador = New CLS_TIEMPoEXTRA
                    Horas_Trabajador.ClaveConcepto = Semana.Semana.ToString()
                Else
                    Horas_Trabajador = Lista.Item(Semana.Semana.ToString)
                End If

                With Horas_Trabajador
                    .DescansoActuales = .DescansoActuales + Semana.DescansoActuales
                    .DescansoAnteriores = .DescansoAnteriores + Semana.DescansoAnteriores
                    .DescansoTotal = .DescansoTotal + Semana.DescansoTotal
                    .FestivoActual = .FestivoActual + Semana.FestivoActual
                    .FestivoAnteriores = .FestivoAnteriores + Semana.FestivoAnteriores
                    .FestivoTotal = .FestivoTotal + Semana.FestivoTotal
                    .HorasExtraActuales = .HorasExtraActuales + Semana.HorasExtraActuales
                    .HorasExtraAnteriores = .HorasExtraAnteriores + Semana.HorasExtraAnteriores
                    .HorasExtraTotales = .HorasExtraTotales + Semana.HorasExtraTotales
                    .HorasExtra_fijas = .HorasExtra_fijas + Semana.HorasExtra_fijas
                End With

                ' Period key and week number are taken from the latest record merged into the
                ' entry.
                Horas_Trabajador.ClavePeriodo = Semana.ClavePeriodo
                Horas_Trabajador.Semana = Semana.Semana

                Lista.Add(Horas_Trabajador)

                SemanaAnt = Semana.Semana
            Next
            ' SemanaAnt is reset so the second pass treats its first entry as a new week and
            ' starts AcumExe from zero.
            SemanaAnt = 0
            ' The minimum wage is read once. Five times it is the exempt allowance that double
            ' hours, holidays and rest days share within each entry.
            mSalarioMinimo = GetSalarioMinimo_(Trabajador, Periodo)

            For Each Semana In Lista

                ' The allowance is refilled for every entry of Lista. For example, a minimum wage
                ' of 100 gives 500, which the double-hour, holiday and rest-day exemptions then
                ' consume in that order.
                ExtrasActuales = (mSalarioMinimo * 5)
                ' AcumExe is the running exempt amount passed to the helpers. It restarts only
                ' when the week differs from the last processed entry.
                If Semana.Semana <> SemanaAnt Then
                    AcumExe = 0
                End If
                ' SUB_HORAS_EXTRAS_DOBLES_P_ and SUB_DESCANSO_ multiply their exempt ceiling by
                ' this record count. SUB_FESTIVO_ replaces it with the rounded-up day count, and
                ' SUB_HORAS_EXTRAS_FIJAS_P_ does not use it.
                nExentos = count
                ' Diferencial is the number of hours paid as double before the rest count as
                ' triple.
                Diferencial = 200 'a cuanto se gobierna

                ' 210 current hours give 200 double and 10 triple; 8 hours give 8 and 0. Both
                ' fields are added to, not assigned, so values already on the entry are kept.
                Semana.HorasExtraDobles += IIf(Semana.HorasExtraActuales >= Diferencial, Diferencial, Semana.HorasExtraActuales)
                Semana.HorasExtraTriples += IIf(Semana.HorasExtraActuales >= Diferencial, Semana.HorasExtraActuales - Diferencial, 0)

                ' The flag is read from Horas_Trabajador, the last entry built by the first pass.
                ' That one flag therefore decides whether each entry in Lista is processed.
                If Not Horas_Trabajador.IsSemanaTrunca Then
                    '
                    '   Horas extras Dobles
                    '
                    mRetHoras = SUB_HORAS_EXTRAS_DOBLES_P_(
                                    mTRABAJADOR,
                                    mPERIODO,
                                    Semana.HorasExtraDobles,
                                    0,
                                    nExentos,
                                    AcumExe)

                    ' Cap1 collects the hours and Total the gross pay. In the helper arrays,
                    ' element 0 is gross, 1 exempt, 2 taxable and 3 accumulated exempt.
                    Conceptos("10").Cap1 += Semana.HorasExtraDobles
                    Conceptos("10").Total += mRetHoras(0)

                    ' Element 3 comes back already including the AcumExe passed in, or equal to
                    ' the helper's ceiling, and it is added onto AcumExe here.
                    AcumExe += mRetHoras(3)

                    ' When the exempt part reaches the remaining allowance, only the allowance
                    ' stays exempt and the excess joins the taxable part in PGR1. Allowance 500,
                    ' exempt 600 and taxable 600 give EX10 +500 and PGR1 +700, and leave nothing
                    ' for holidays or rest days.
                    If mRetHoras(1) >= ExtrasActuales Then
                        Conceptos("EX10").Total += ExtrasActuales
                        Conceptos("PGR1").Total += mRetHoras(2) + (mRetHoras(1) - ExtrasActuales)
                        Conceptos("10").Exento += ExtrasActuales
                        Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                        ExtrasActuales = 0
                    Else
                        ' Otherwise the whole exempt part is kept and deducted from the allowance,
                        ' floored at zero: 500 minus 300 leaves 200 for the following items.
                        Conceptos("EX10").Total += mRetHoras(1)
                        Conceptos("PGR1").Total += mRetHoras(2)
                        Conceptos("10").Exento += mRetHoras(1)
                        Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                        ExtrasActuales -= mRetHoras(1)
                        ExtrasActuales = IIf(ExtrasActuales <= 0, 0, ExtrasActuales)
                    End If


                    '
                    '   Horas extras Triples
                    '


                    mRetHoras_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(
                                    mTRABAJADOR,
                                    Semana.HorasExtraTriples)

                    ' Triple hours carry no exemption: the helper returns the whole amount as
                    ' taxable.
                    Conceptos("11").Cap1 += Semana.HorasExtraTriples
                    Conceptos("11").Total += mRetHoras_Triples(0)
                    Conceptos("PGR1").Total += mRetHoras_Triples(2)
                    ' Exento of concept 11 is reset for every entry, so Gravado equals the
                    ' accumulated Total.
                    Conceptos("11").Exento = 0
                    Conceptos("11").Gravado = Conceptos("11").Total - Conceptos("11").Exento


                    '
                    '   Festivos
                    '

                    mRetFestivos = SUB_FESTIVO_(
                                  mTRABAJADOR,
                                  mPERIODO,
                                  Semana.FestivoActual,
                                  0,
                                  nExentos,
                                  AcumExe)
                    ' Holidays post to concept 17 and EX17, drawing on whatever allowance the
                    ' double hours left.
                    Conceptos("17").Cap1 += Semana.FestivoActual
                    Conceptos("17").Total += mRetFestivos(0)
                    AcumExe += mRetFestivos(3)

                    ' Same capping as for double hours, applied to the holiday exempt part against
                    ' the remaining allowance.
                    If mRetFestivos(1) >= ExtrasActuales Then
                        Conceptos("EX17").Total += ExtrasActuales
                        Conceptos("PGR1").Total += mRetFestivos(2) + (mRetFestivos(1) - ExtrasActuales)
                        Conceptos("17").Exento += ExtrasActuales
                        Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                        ExtrasActuales = 0
                    Else
                        Conceptos("EX17").Total += mRetFestivos(1)
                        Conceptos("PGR1").Total += mRetFestivos(2)
                        Conceptos("17").Exento += mRetFestivos(1)
                        Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                        ExtrasActuales -= mRetFestivos(1)
                        ExtrasActuales = IIf(ExtrasActuales <= 0, 0, ExtrasActuales)
                    End If


                    '
                    '   Descansos
                    '


                    mRetDescansos = SUB_DESCANSO_(
                                  mTRABAJADOR,
                                  mPERIODO,
                                  Semana.DescansoActuales,
                                  0,
                                  nExentos,
                                  AcumExe)


                    ' Rest days post to concept 18 and EX18 and are the last to draw on the
                    ' allowance.
                    Conceptos("18").Cap1 += Semana.DescansoActuales
                    Conceptos("18").Total += mRetDescansos(0)
                    AcumExe += mRetDescansos(3)

                    ' Same capping again. An allowance already spent at zero sends the whole
                    ' rest-day exempt part to PGR1.
                    If mRetDescansos(1) >= ExtrasActuales Then
                        Conceptos("EX18").Total += ExtrasActuales
                        Conceptos("PGR1").Total += mRetDescansos(2) + (mRetDescansos(1) - ExtrasActuales)
                        Conceptos("18").Exento += ExtrasActuales
                        Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                        ExtrasActuales = 0
                    Else
                        Conceptos("EX18").Total += mRetDescansos(1)
                        Conceptos("PGR1").Total += mRetDescansos(2)
                        Conceptos("18").Exento += mRetDescansos(1)
                        Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                        ExtrasActuales -= mRetDescansos(1)
                        ExtrasActuales = IIf(ExtrasActuales <= 0, 0, ExtrasActuales)
                    End If


                    '
                    '   Horas extras fijas al 200%
                    '

                    mRetHoras_Fijas = SUB_HORAS_EXTRAS_FIJAS_P_(
                                  mTRABAJADOR,
                                  mPERIODO,
                                  Semana.HorasExtra_fijas,
                                  0,
                                  nExentos,
                                  AcumExe)
                    ' Fixed hours post to concept 10C, but their exempt part is added to EX10. It
                    ' is not limited by the weekly allowance; the helper applies its own
                    ' five-minimum-wage ceiling.
                    Conceptos("10C").Cap1 += Semana.HorasExtra_fijas
                    Conceptos("10C").Total += mRetHoras_Fijas(0)
                    Conceptos("EX10").Total += mRetHoras_Fijas(1)
                    Conceptos("PGR1").Total += mRetHoras_Fijas(2)
                    Conceptos("10C").Exento += mRetHoras_Fijas(1)
                    Conceptos("10C").Gravado = Conceptos("10C").Total - Conceptos("10C").Exento
                    ' Fixed hours also feed AcumExe, which the next entry of the same week passes
                    ' on to the helpers.
                    AcumExe += mRetHoras_Fijas(3)

                    '
                    '   Actualizamos la clave de la semana anterior
                    '
                    SemanaAnt = Semana.Semana


                End If


            Next

            'Calculo de exento
            Conceptos("EXEN").Total += Conceptos("EX10").Total
            ' EXEN receives the per-type exempt totals. EX10 already holds both double-hour and
            ' fixed-hour exemptions.
            Conceptos("EXEN").Total += Conceptos("EX17").Total
            Conceptos("EXEN").Total += Conceptos("EX18").Total

        Catch ex As Exception
            ' On an exception, concepts updated for earlier entries keep their values and the
            ' function returns Nothing.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Triple hours are paid at three times the hourly rate of an 8-hour day. SueldoDiario 400
    ''' gives 50 per hour and 150 per triple hour, so 10 hours yield 1500, all taxable. With zero or
    ''' negative hours, all four values stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Indices 0 to 3 hold gross, exempt, taxable and accumulated exempt; exempt and
        ' accumulation are never set here, so they stay 0.
        Dim mResult(3) As Double 'Monto, Monto Exento, Monto Gravable, Monto De Acumulacion (Exento) 

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mResult(0) = (.SueldoDiario / 8 * 3) * Horas

                    mResult(2) = mResult(0)
                    mResult(2) = mResult(0)

                End If

                Return mResult

            End With
        Catch ex As Exception
            ' After showing the message the function returns Nothing instead of an array.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try



    End Function

    ''' <summary>
    ''' Splits double-hour pay into exempt and taxable parts under a ceiling of five minimum wages
    ''' times nExentos. The ceiling limits both this call's exemption and AcumEx plus it.
    ''' MontoAnterior is not used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal Horas As Double, ByVal MontoAnterior As Double, _
                                             ByVal nExentos As Integer, _
                                             ByVal AcumEx As Double) As Double()
        ' Five slots are allocated but only indices 0 to 3 are filled.
        Dim mResult(4) As Double 'Monto, Monto Exento, Monto Gravable, Monto De Acumulacion (Exento) 

        Try
            Dim mTrabajadorSalCot As CLS_TRABAJADORc
            Dim SalarioMinimo As Double
            Dim ExenMaximoTrab As Double
            mTrabajadorSalCot = mTRABAJADOR
            mPeriodo = mPERIODO

            ' With zero or negative hours all values are 0, including the accumulation, which is
            ' then 0 rather than AcumEx.
            If (Horas > 0) Then
                SalarioMinimo = GetSalarioMinimo_(mTrabajadorSalCot, mPeriodo)
                ' For example, minimum wage 100 and nExentos 1 give a ceiling of 500.
                ExenMaximoTrab = (SalarioMinimo * 5) * nExentos

                ' The hourly rate is the daily wage over 8, doubled: SueldoDiario 400 and 6 hours
                ' give 600.
                mResult(0) = (mTrabajadorSalCot.SueldoDiario / 8 * 2) * Horas

                ' A worker paid at most the minimum wage gets the whole amount exempt. Otherwise
                ' half is exempt up to the ceiling: with 600, half is 300, which is at most 500,
                ' so exempt 300, taxable 300, accumulation 300.
                If mTrabajadorSalCot.SueldoDiario <= SalarioMinimo Then
                    mResult(1) = mResult(0)
                    mResult(3) = mResult(0)
                ElseIf (mResult(0) / 2) <= ExenMaximoTrab Then
                    mResult(1) = mResult(0) / 2
                    mResult(2) = mResult(0) / 2
                    mResult(3) = mResult(0) / 2
                Else
                    mResult(1) = ExenMaximoTrab
                    mResult(2) = mResult(0) - ExenMaximoTrab
                    mResult(3) = ExenMaximoTrab
                End If

                ' If earlier exemptions plus this one pass the ceiling, the exempt part is cut to
                ' what is left. AcumEx 250 gives 250 + 300 = 550 > 500, so exempt becomes 250,
                ' taxable 350 and accumulation 500. An AcumEx already above the ceiling leaves
                ' exempt at 0 and all pay taxable.
                If (AcumEx + mResult(3)) > ExenMaximoTrab Then

                    mResult(2) += mResult(1)
                    mResult(1) = ExenMaximoTrab - AcumEx
                    If (mResult(1) < 0) Then
                        mResult(1) = 0
                    End If
                    mResult(2) -= mResult(1)
                    mResult(3) = ExenMaximoTrab
                Else
                    ' Below the ceiling the accumulation returned is the running total including
                    ' AcumEx.
                    mResult(3) = AcumEx + mResult(3)
                End If
            End If

            Return mResult

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same split as the double-hours helper, with two differences. The hourly rate
    ''' divides the daily wage by 7, and the ceiling is five minimum wages with no nExentos factor;
    ''' nExentos and MontoAnterior are accepted but not used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal Horas As Double, ByVal MontoAnterior As Double, _
                                                 ByVal nExentos As Integer, _
                                                 ByVal AcumEx As Double) As Double()
        Dim mResult(4) As Double 'Monto, Monto Exento, Monto Gravable, Monto De Acumulacion (Exento) 

        Try
            Dim mTrabajadorSalCot As CLS_TRABAJADORc
            Dim SalarioMinimo As Double
            Dim ExenMaximoTrab As Double
            mTrabajadorSalCot = mTRABAJADOR
            mPeriodo = mPERIODO

            If (Horas > 0) Then
                SalarioMinimo = GetSalarioMinimo_(mTrabajadorSalCot, mPeriodo)
                ExenMaximoTrab = (SalarioMinimo * 5)

                ' SueldoDiario 350 gives 50 per hour, doubled to 100, so 3 hours yield 300.
                mResult(0) = (mTrabajadorSalCot.SueldoDiario / 7 * 2) * Horas

                If mTrabajadorSalCot.SueldoDiario <= SalarioMinimo Then
                    mResult(1) = mResult(0)
                    mResult(3) = mResult(0)
                ElseIf (mResult(0) / 2) <= ExenMaximoTrab Then
                    mResult(1) = mResult(0) / 2
                    mResult(2) = mResult(0) / 2
                    mResult(3) = mResult(0) / 2
                Else
                    mResult(1) = ExenMaximoTrab
                    mResult(2) = mResult(0) - ExenMaximoTrab
                    mResult(3) = ExenMaximoTrab
                End If

                ' AcumEx is checked against this single-week ceiling: AcumEx 400 and accumulation
                ' 150 pass 500, so only 100 stays exempt.
                If (AcumEx + mResult(3)) > ExenMaximoTrab Then

                    mResult(2) += mResult(1)
                    mResult(1) = ExenMaximoTrab - AcumEx
                    If (mResult(1) < 0) Then
                        mResult(1) = 0
                    End If
                    mResult(2) -= mResult(1)
                    mResult(3) = ExenMaximoTrab
                Else
                    mResult(3) = AcumEx + mResult(3)
                End If
            End If

            Return mResult

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   SUB_DESCANSO_
    '
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                                 ByVal nExentos As Double, _
                                                 ByVal AcumEx As Double) As Double()
        ' Rest days are paid at twice the daily wage per day, with the same exempt split as the
        ' double-hours helper and a ceiling of five minimum wages times nExentos. Indices 0 to 3
        ' are returned.
        Dim mResult(4) As Double 'Monto, Monto Exento, Monto Gravable, Monto De Acumulacion (Exento) 

        Try
            Dim mTrabajadorSalCot As CLS_TRABAJADORc
            Dim SalarioMinimo As Double
            Dim ExenMaximoTrab As Double
            mTrabajadorSalCot = mTRABAJADOR
            mPeriodo = mPERIODO

            If (Dias > 0) Then
                SalarioMinimo = GetSalarioMinimo_(mTrabajadorSalCot, mPeriodo)
                ExenMaximoTrab = (SalarioMinimo * 5) * nExentos


                ' SueldoDiario 300 and 1.5 days give 900.
                mResult(0) = (mTrabajadorSalCot.SueldoDiario * 2) * Dias

                If mTrabajadorSalCot.SueldoDiario <= SalarioMinimo Then
                    mResult(1) = mResult(0)
                    mResult(3) = mResult(0)
                ElseIf (mResult(0) / 2) <= ExenMaximoTrab Then
                    mResult(1) = mResult(0) / 2
                    mResult(2) = mResult(0) / 2
                    mResult(3) = mResult(0) / 2
                Else
                    mResult(1) = ExenMaximoTrab
                    mResult(2) = mResult(0) - ExenMaximoTrab
                    mResult(3) = ExenMaximoTrab
                End If

                ' Same accumulation check: the exempt part is cut to the ceiling minus AcumEx,
                ' floored at 0, and the rest moves to taxable.
                If (AcumEx + mResult(3)) > ExenMaximoTrab Then

                    mResult(2) += mResult(1)
                    mResult(1) = ExenMaximoTrab - AcumEx
                    If (mResult(1) < 0) Then
                        mResult(1) = 0
                    End If
                    mResult(2) -= mResult(1)
                    mResult(3) = ExenMaximoTrab
                Else
                    mResult(3) = AcumEx + mResult(3)
                End If

            End If

            Return mResult

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                                 ByVal nExentos As Double, _
                                                 ByVal AcumEx As Double) As Double()
        ' Holiday pay follows the rest-day formula, but the ceiling multiplier is the number of
        ' holiday days rounded up, not the nExentos passed in.
        Dim mResult(4) As Double 'Monto, Monto Exento, Monto Gravable, Monto De Acumulacion (Exento) 

        Try
            Dim mTrabajadorSalCot As CLS_TRABAJADORc
            Dim SalarioMinimo As Double
            Dim ExenMaximoTrab As Double
            mTrabajadorSalCot = mTRABAJADOR
            mPeriodo = mPERIODO

            If (Dias > 0) Then
                SalarioMinimo = GetSalarioMinimo_(mTrabajadorSalCot, mPeriodo)

                ' Partial days count as whole days: 1.5 days becomes 2 and 2 days stays 2. With
                ' minimum wage 100, 1.5 days therefore get a ceiling of 1000.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ExenMaximoTrab = (SalarioMinimo * 5) * nExentos

                ' SueldoDiario 300 and 1.5 days give 900. Half is 450, under the 1000 ceiling, so
                ' for a wage above the minimum 450 is exempt and 450 taxable.
                mResult(0) = (mTrabajadorSalCot.SueldoDiario * 2) * Dias

                If mTrabajadorSalCot.SueldoDiario <= SalarioMinimo Then
                    mResult(1) = mResult(0)
                    mResult(3) = mResult(0)
                ElseIf (mResult(0) / 2) <= ExenMaximoTrab Then
                    mResult(1) = mResult(0) / 2
                    mResult(2) = mResult(0) / 2
                    mResult(3) = mResult(0) / 2
                Else
                    mResult(1) = ExenMaximoTrab
                    mResult(2) = mResult(0) - ExenMaximoTrab
                    mResult(3) = ExenMaximoTrab
                End If

                ' An AcumEx of 800 plus 450 passes 1000, so the exempt part becomes 200 and the
                ' taxable part 700.
                If (AcumEx + mResult(3)) > ExenMaximoTrab Then
                    mResult(2) += mResult(1)
                    mResult(1) = ExenMaximoTrab - AcumEx
                    If (mResult(1) < 0) Then
                        mResult(1) = 0
                    End If
                    mResult(2) -= mResult(1)
                    mResult(3) = ExenMaximoTrab
                Else
                    mResult(3) = AcumEx + mResult(3)
                End If
            End If
            Return mResult
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_10A_HorasDobles
    '
    Public Function p_10A_HorasDobles( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    ) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            Conceptos = mCONCEPTOS
            ' A captured 10A takes Cap1 as a ready amount. An uncaptured one keeps its Total,
            ' which is still added to PGR1.
            If Conceptos.Item("10A").Capturado Then
                Conceptos.Item("10A").Total = Conceptos.Item("10A").Cap1
            End If

            mConcepto = Conceptos.Item("PGR1")
            mConcepto.Total += Conceptos("10A").Total

            Conceptos("10A").Exento = 0
            Conceptos("10A").Gravado = Conceptos("10A").Total - Conceptos("10A").Exento
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try


    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_12_ANTICIPO_SUELDO_
    '
    Public Function p_12_ANTICIPO_SUELDO_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            ' When Cap1 holds days, Total is reset to days times the daily wage. When Cap1 is
            ' zero, Total is not reset and Cap2 is added to whatever it held. Example: Cap1 3,
            ' SueldoDiario 200, Cap2 100 gives 700.
            If (Conceptos("12").Cap1 <> 0) Then _
              Conceptos("12").Total = Conceptos("12").Cap1 * Trabajador.SueldoDiario
            Conceptos("12").Total += Conceptos("12").Cap2

            Conceptos("PGR1").Total += Conceptos("12").Total() 'Total Gravadoa = Todo el monto del Concepto

            Conceptos("12").Exento = 0
            Conceptos("12").Gravado = Conceptos("12").Total - Conceptos("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_13_GRATIFICACIONES_
    '
    Public Function p_13_GRATIFICACIONES_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            ' Same rule as the salary advance: Cap1 2, SueldoDiario 250, Cap2 0 gives 500; a zero
            ' Cap1 adds Cap2 onto the existing Total.
            If (Conceptos("13").Cap1 <> 0) Then _
              Conceptos("13").Total = Conceptos("13").Cap1 * Trabajador.SueldoDiario
            Conceptos("13").Total += Conceptos("13").Cap2

            Conceptos("PGR1").Total += Conceptos("13").Total() 'Total Gravadoa = Todo el monto del Concepto

            Conceptos("13").Exento = 0
            Conceptos("13").Gravado = Conceptos("13").Total - Conceptos("13").Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_14_RETROACTIVO_
    '
    Public Function p_14_RETROACTIVO_( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim dblCap2 As Double
        Dim dblCap1 As Double = 0

        Try

            Conceptos = mCONCEPTOS
            ' Cap1 is the taxable and Cap2 the exempt part, and both default to 0. Cap1 400 and
            ' Cap2 100 give Total 500, PGR1 +400 and EXEN +100.
            If Conceptos("14").Cap1 <> 0 Then
                dblCap1 = Conceptos("14").Cap1
            End If
            If Conceptos("14").Cap2 <> 0 Then
                dblCap2 = Conceptos("14").Cap2
            End If

            Conceptos("14").Total = dblCap1 + dblCap2
            Conceptos("PGR1").Total += dblCap1
            Conceptos("EXEN").Total += dblCap2
            Conceptos("14").Exento = dblCap2
            Conceptos("14").Gravado = dblCap1

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function


    '/////////////////////////////////////////////////////
    '
    '   p_15_TURNOS_DOBLES_
    '
    Public Function p_15_TURNOS_DOBLES_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try

            Conceptos = mCONCEPTOS
            ' Shifts in Cap1 are paid at twice the daily wage, plus Cap2. A captured concept with
            ' Cap1 = 0 gets Total 0 before Cap2 is added. The uncaptured branch uses the same
            ' product, so both paths agree: Cap1 2 and SueldoDiario 300 give 1200.
            If Conceptos("15").Capturado Then
                If Conceptos("15").Cap1 <> 0.0 Then
                    Conceptos("15").Total = Conceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    Conceptos("15").Total = 0.0
                End If
            Else
                Conceptos("15").Total = Conceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            Conceptos("15").Total += Conceptos("15").Cap2

            Conceptos("PGR1").Total += Conceptos("15").Total()

            Conceptos("15").Exento = 0
            Conceptos("15").Gravado = Conceptos("15").Total - Conceptos("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_16_COMPENSACIONES_
    '
    Public Function p_16_COMPENSACIONES_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            ' Same rule as the salary advance: a zero Cap1 leaves the existing Total in place
            ' before Cap2 is added.
            If (Conceptos("16").Cap1 <> 0) Then
                Conceptos("16").Total = Conceptos("16").Cap1 * Trabajador.SueldoDiario
            End If
            Conceptos("16").Total += Conceptos("16").Cap2

            Conceptos("PGR1").Total += Conceptos("16").Total

            Conceptos("16").Exento = 0
            Conceptos("16").Gravado = Conceptos("16").Total - Conceptos("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////
    '
    '   p_16A_EVENTOS_
    '
    Public Function p_16A_EVENTOS_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            ' Events take Cap1 as a ready amount and always overwrite Total, whether or not the
            ' concept was captured.
            Conceptos("16A").Total = Conceptos("16A").Cap1

            Conceptos("PGR1").Total += Conceptos("16A").Total

            Conceptos("16A").Exento = 0
            Conceptos("16A").Gravado = Conceptos("16A").Total - Conceptos("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try

    End Function



End Class
