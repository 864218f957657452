' Payroll routines that work out overtime, worked holidays, worked rest days, double shifts,
' bonuses, Sunday premium and vacation pay, writing each result into the concept collection under
' a string key such as "10", "17" or "EXEN". p_10_HORAS_EXTRAS_ first merges overtime records of
' the same week, then sends each week through private helpers that return arrays holding the
' total, the exempt part, the taxed part and a running exempt sum capped by multiples of the
' minimum wage from GetSalarioMinimo_. Several keys (EXEN, EX10, PGR1, Cap1 of 10, 11, 17 and 18)
' are added to without being reset, so running a routine twice adds its amounts twice. Call order
' matters: p_10C reads the exempt parts of 10, 17 and 18, and p_17 and p_18 overwrite the totals
' that p_10 adds to.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Partial Public Class CLS_PRIRERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concepts 10 (double hours), 11 (triple hours), 17 (holiday) and 18 (rest day) from
    ''' the week records in mCONCEPTOSHrs, then adds the exempt sums to EXEN; errors are shown in a
    ''' message box instead of being raised.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' HORAS EXTRAS DOBLES 
        Dim semana As Integer
        Dim mCON As CLS_TIEMPoEXTRA
        Dim mTiempo As CLS_TIEMPoEXTRA
        Dim resultado As Double()

        ' With no overtime collection nothing is reset, so the concepts keep their earlier values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' Only 10, EX10 and 11 are zeroed here; 17 and 18 keep whatever Total they
                        ' had and this routine adds to it.
                        mCONCEPTOS.Item("10").Total = 0
                        mCONCEPTOS.Item("10").Exento = 0
                        mCONCEPTOS.Item("EX10").Total = 0
                        mCONCEPTOS.Item("11").Total = 0
                        Dim AcumEx As Double = 0
                        Dim mHrs As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim i As Integer = 0

                        For Each mTiempo In mCONCEPTOSHrs
                            i += 1

                            'Se cambio para la sumarizacion de las horas extras
                            If mTiempo.Semana <> semana Then
                                ' A record whose week differs from the previous record starts a
                                ' new group, so records of one week merge only when they come one
                                ' after another; semana starts at 0 for the first record.
                                mCON = New CLS_TIEMPoEXTRA
                                mCON.ClaveConcepto = mTiempo.Semana.ToString
                            Else
                                ' Same week as the previous record: the group is looked up by its
                                ' week number as text, the key set when it was created.
                                mCON = mHrs.Item(mTiempo.Semana.ToString)
                            End If
                            With mCON
                                .DescansoActuales += mTiempo.DescansoActuales
                                .DescansoAnteriores += mTiempo.DescansoAnteriores
                                .DescansoTotal += mTiempo.DescansoTotal

                                .FestivoActual += mTiempo.FestivoActual
                                .FestivoAnteriores += mTiempo.FestivoAnteriores
                                .FestivoTotal += mTiempo.FestivoTotal

                                .HorasExtraActuales += mTiempo.HorasExtraActuales
                                .HorasExtraAnteriores += mTiempo.HorasExtraAnteriores
                                .HorasExtraTotales += mTiempo.HorasExtraTotales
                                .HorasExtra_fijas += mTiempo.HorasExtra_fijas
                            End With
                            ' The group takes the period and week of the last record merged into
                            ' it.
                            mCON.ClavePeriodo = mTiempo.ClavePeriodo
                            mCON.Semana = mTiempo.Semana
                            mHrs.Add(mCON)
                            ' Remembers this record's week so the next record can tell whether it
                            ' belongs to the same group.
                            semana = mTiempo.Semana
                        Next

                        ' Reused in the second loop to detect a change of week for resetting
                        ' AcumEx.
                        semana = 0
                        Dim MontoA As Double
                        ' Read once; every cap below is a multiple of this minimum wage.
                        Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim nExentos_t_d As Double

                        Dim nExentos As Integer
                        Dim nHorasExentas As Integer
                        Dim nHorasDobles As Integer


                        For Each mTiempo In mHrs
                            ' Categories starting with "Q" get a ceiling of 10 minimum wages, all
                            ' others 5; the remaining amount is reset for every group.
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            nExentos_t_d = SalMin * nExentos
                            'Se encicla para quitar la parte de los acumulados y dejar lo del periodo


                            If mTiempo.Semana <> semana Then
                                ' AcumEx carries the exempt sum between the double, holiday and
                                ' rest-day helpers of one week and starts again at 0 on a new
                                ' week.
                                AcumEx = 0
                            End If
                            ' MontoA holds the week's rest days rounded up, not a money amount.
                            ' It reaches the helpers as their nExentos argument, and only
                            ' SUB_DESCANSO_ reads it, so the rest-day exempt ceiling there grows
                            ' with these days.
                            MontoA = Ceiling(mTiempo.DescansoActuales)
                            nHorasExentas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            nHorasDobles = 9
                            With mTiempo
                                ' The first 9 hours of the week are paid double and the rest
                                ' triple, e.g. 12 hours give 9 double and 3 triple, while 7 hours
                                ' give 7 double and 0 triple; the values are added to what the
                                ' group already holds.
                                .HorasExtraDobles += IIf((.HorasExtraActuales >= nHorasDobles), nHorasDobles, .HorasExtraActuales)
                                .HorasExtraTriples += IIf((.HorasExtraActuales >= nHorasDobles), .HorasExtraActuales - nHorasDobles, 0)

                            End With

                            ' mCON still refers to the last group built in the first loop, so this
                            ' one flag decides for every week whether the week is paid; when it is
                            ' set nothing is added and semana is not updated.
                            If Not mCON.IsSemanaTrunca Then
                                'CONCEPTO TIPO 1 HORAS EXTRAS DOBLES 
                                resultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempo.HorasExtraDobles, 0, MontoA, AcumEx)
                                ' resultado holds 0 = total pay, 1 = exempt part, 2 = taxed part,
                                ' 3 = running exempt sum for the week; only the exempt part goes
                                ' into Exento and EX10.
                                With mCONCEPTOS.Item("10")
                                    .Cap1 += mTiempo.HorasExtraDobles
                                    .Total += resultado(0)
                                    .Exento += resultado(1)
                                End With
                                mCONCEPTOS.Item("EX10").Total += resultado(1)

                                ' resultado(3) already includes the AcumEx passed in and the whole
                                ' of it is added, e.g. 0 passed in with a 450 exempt part gives
                                ' AcumEx 450, and a later call with 450 passed in and a 600 own
                                ' part returns 1050, taking AcumEx to 1500.
                                AcumEx += resultado(3)

                                ' nExentos_t_d counts down what is left of this group's ceiling
                                ' and never drops below 0.
                                If resultado(1) >= nExentos_t_d Then
                                    nExentos_t_d = 0
                                Else
                                    nExentos_t_d -= resultado(1)
                                    nExentos_t_d = IIf(nExentos_t_d <= 0, 0, nExentos_t_d)
                                End If
                                'OJO ESTA EXENTO DE FORMA FORZADA
                                resultado = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempo.HorasExtraTriples)
                                ' Triple hours come back with no exempt part, so only Cap1 and
                                ' Total of concept 11 change.
                                With mCONCEPTOS.Item("11")
                                    .Cap1 += mTiempo.HorasExtraTriples
                                    .Total += resultado(0)
                                End With

                                'TIPO 7 FESTIVO TRABAJADO
                                resultado = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempo.FestivoActual, 0, MontoA, AcumEx)

                                ' Only Cap1 and Total of 17 are updated here; the holiday exempt
                                ' part is not added to 17.Exento or EX10.
                                With mCONCEPTOS.Item("17")
                                    .Cap1 += mTiempo.FestivoActual
                                    .Total += resultado(0)
                                End With

                                ' Holiday exempt sum joins the week's AcumEx before the rest-day
                                ' helper is called.
                                AcumEx += resultado(3)

                                ' The remaining ceiling ends at 0 once the holiday exempt part
                                ' reaches it; when the part is 0, the remaining amount is cleared
                                ' only if concept 17 already has a total, which may include
                                ' earlier weeks or earlier runs.
                                If resultado(1) >= nExentos_t_d Then
                                    If nExentos_t_d > 0 Then
                                        nExentos_t_d = 0
                                    Else
                                        If mCONCEPTOS.Item("17").Total <> 0 Then
                                            nExentos_t_d = 0
                                        End If
                                    End If
                                Else
                                    If resultado(1) <> 0 Then
                                        nExentos_t_d -= resultado(1)
                                        nExentos_t_d = IIf(nExentos_t_d <= 0, 0, nExentos_t_d)
                                    Else
                                        If mCONCEPTOS.Item("17").Total <> 0 Then 'SE AGREGO PORQUE SOLO EN ESTA VALIDACION NO TIENE UN EXENTO FORZADO
                                            nExentos_t_d = 0
                                        End If
                                    End If
                                End If

                                'TIPO 5 DFESCANSO TRABAJADO EN DIAS
                                resultado = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempo.DescansoActuales, 0, MontoA, AcumEx)
                                ' The rest-day helper received MontoA, the week's rest days
                                ' rounded up, as its count of exempt days.
                                With mCONCEPTOS.Item("18")
                                    .Cap1 += mTiempo.DescansoActuales
                                    .Total += resultado(0)
                                End With

                                AcumEx += resultado(3)

                                If resultado(1) >= nExentos_t_d Then
                                    nExentos_t_d = 0
                                Else
                                    nExentos_t_d -= resultado(1)
                                    nExentos_t_d = IIf(nExentos_t_d <= 0, 0, nExentos_t_d)
                                End If

                                ' Updated only for paid weeks, so AcumEx is reset whenever the
                                ' next group's week differs from the last paid one.
                                semana = mTiempo.Semana
                            End If
                        Next

                        ' EX10 holds the double-time exempt parts summed above, while EX17 and EX18
                        ' are set elsewhere. EXEN is added to, not reset.
                        With mCONCEPTOS.Item("EXEN") 'esto va a doble y triple
                            .Total += mCONCEPTOS.Item("EX10").Total
                            .Total += mCONCEPTOS.Item("EX17").Total
                            .Total += mCONCEPTOS.Item("EX18").Total
                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message box replaces the exception, so a failure partway leaves the concepts
            ' half updated and the caller gets no error.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours as SueldoDiario / 8 * 2 per hour and splits the pay into exempt and
    ''' taxed parts against a ceiling of 10 minimum wages for "Q" categories and 5 otherwise;
    ''' MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SalMin As Double
        Dim exentas_d As Double
        Dim nExentos_D As Double
        Dim resultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' With zero or negative hours all five slots stay 0.
                    If Horas > 0 Then
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        exentas_d = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        nExentos_D = SalMin * exentas_d
                        ' E.g. SueldoDiario 400 and 9 hours give 400 / 8 * 2 * 9 = 900.
                        resultado(0) = (mTRABAJADOR.SueldoDiario / 8 * 2 * Horas)

                        ' A daily wage at or below the minimum makes the whole pay exempt; slot 2
                        ' then stays 0.
                        If mTRABAJADOR.SueldoDiario <= SalMin Then 'ESTO ES PARA TODO LO QUE PAGA EXENTO 
                            resultado(1) = resultado(0)
                            resultado(3) = resultado(0)
                        Else
                            ' Above the minimum, half the pay is exempt up to the ceiling, e.g.
                            ' SalMin 200 and a non-"Q" category give a ceiling of 1000, so 900 pay
                            ' yields 450 exempt and 450 taxed, while 2400 pay yields 1000 exempt
                            ' and 1400 taxed.
                            If (resultado(0) / 2) <= nExentos_D Then
                                resultado(1) = resultado(0) / 2
                                resultado(2) = resultado(0) / 2
                                resultado(3) = resultado(0) / 2
                            Else
                                resultado(1) = nExentos_D
                                resultado(2) = resultado(0) - nExentos_D
                                resultado(3) = nExentos_D
                            End If
                        End If

                        ' The weekly cap: if the sum already counted plus this exempt part passes
                        ' the ceiling, only the room left is exempt, e.g. AcumEx 700 with 450
                        ' against 1000 leaves 300 exempt and slot 3 at 1000; slot 2 is not changed
                        ' here.
                        If AcumEx + resultado(3) > nExentos_D Then 'Aqui se separa las exentas de las gravadas SOLO SEMANAL 
                            resultado(1) = nExentos_D - AcumEx
                            If resultado(1) < 0 Then resultado(1) = 0
                            resultado(3) = nExentos_D
                        Else
                            resultado(3) = AcumEx + resultado(3)
                        End If
                    End If
                End With
            End With
            Return resultado
        Catch ex As Exception
            ' After a caught error the function ends without Return and yields Nothing, so the
            ' caller's indexing of the result then fails inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple-time hours as SueldoDiario / 8 * 3 per hour, all of it taxed; the array has
    ''' four slots and slot 1 stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim resultado(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' E.g. SueldoDiario 400 and 3 hours give 400 / 8 * 3 * 3 = 450 in slots 0 and
                    ' 2.
                    resultado(0) = (.SueldoDiario / 8 * 3 * Horas)
                    resultado(2) = resultado(0)
                    resultado(2) = resultado(0)
                End If
                Return resultado
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holidays at twice the daily wage per day, with an exempt ceiling of 5 minimum
    ''' wages per day rounded up; the nExentos passed in is overwritten and MontoAnterior is not
    ''' read.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim SalMin As Double
        Dim nExentos_t_t As Double
        Dim resultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Rounds the days up to a whole number through Decimal truncation, e.g.
                        ' 1.5 becomes 2 and 2.0 stays 2.
                        nExentos = IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias)))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                        ' E.g. SalMin 200 and 2 rounded days give a ceiling of 200 * 5 * 2 = 2000.
                        nExentos_t_t = SalMin * 5 * nExentos
                        ' E.g. SueldoDiario 400 and 1.5 days give 400 * 2 * 1.5 = 1200, whose half
                        ' 600 is within a 2000 ceiling.
                        resultado(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias)

                        If mTRABAJADOR.SueldoDiario <= SalMin Then 'ESTO ES PARA TODO LO QUE PAGA EXENTO 
                            resultado(1) = resultado(0)
                            resultado(3) = resultado(0)
                        Else
                            If (resultado(0) / 2) <= nExentos_t_t Then
                                resultado(1) = resultado(0) / 2
                                resultado(2) = resultado(0) / 2
                                resultado(3) = resultado(0) / 2
                            Else
                                resultado(1) = nExentos_t_t
                                resultado(2) = resultado(0) - nExentos_t_t
                                resultado(3) = nExentos_t_t
                            End If
                        End If

                        ' Same weekly cap as the double-hours helper, but measured against this
                        ' helper's own ceiling while AcumEx includes the double-hours exempt sum.
                        If AcumEx + resultado(3) > nExentos_t_t Then 'Aqui se separa las exentas de las gravadas SOLO SEMANAL
                            resultado(1) = nExentos_t_t - AcumEx
                            If resultado(1) < 0 Then resultado(1) = 0
                            resultado(3) = nExentos_t_t
                        Else
                            resultado(3) = AcumEx + resultado(3)
                        End If
                    End If
                End With
                Return resultado
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked rest days at twice the daily wage per day; unlike the holiday helper it uses
    ''' the nExentos passed in as the number of days for the ceiling.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim SalMin As Double
        Dim nExentos_t_t As Double
        Dim resultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' p_10 passes the rest days rounded up, so 1.5 days with SalMin 200 give a
                        ' ceiling of 200 * 5 * 2 = 2000; a count of 0 makes the ceiling 0 and so
                        ' nothing exempt for wages above the minimum.
                        nExentos_t_t = SalMin * 5 * nExentos
                        resultado(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias)
                        If mTRABAJADOR.SueldoDiario <= SalMin Then 'ESTO ES PARA TODO LO QUE PAGA EXENTO 
                            resultado(1) = resultado(0)
                            resultado(3) = resultado(0)
                        Else
                            If (resultado(0) / 2) <= nExentos_t_t Then
                                resultado(1) = resultado(0) / 2
                                resultado(2) = resultado(0) / 2
                                resultado(3) = resultado(0) / 2
                            Else
                                resultado(1) = nExentos_t_t
                                resultado(2) = resultado(0) - nExentos_t_t
                                resultado(3) = nExentos_t_t
                            End If
                        End If

                        If AcumEx + resultado(3) > nExentos_t_t Then 'Aqui se separa las exentas de las gravadas SOLO SEMANAL
                            resultado(1) = nExentos_t_t - AcumEx
                            If resultado(1) < 0 Then resultado(1) = 0
                            resultado(3) = nExentos_t_t
                        Else
                            resultado(3) = AcumEx + resultado(3)
                        End If
                    End If
                End With
                Return resultado
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed overtime hours at SueldoDiario / 7 * 2 per hour with a flat ceiling of 5
    ''' minimum wages, then applies the same half-exempt split and weekly cap as the other helpers.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SalMin As Double
        Dim nExentos_t_t As Double
        Dim resultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        nExentos_t_t = SalMin * 5
                        ' E.g. SueldoDiario 350 and 4 hours give 350 / 7 * 2 * 4 = 400.
                        resultado(0) = (mTRABAJADOR.SueldoDiario / 7 * 2 * Horas)
                        If mTRABAJADOR.SueldoDiario <= SalMin Then 'ESTO ES PARA TODO LO QUE PAGA EXENTO 
                            resultado(1) = resultado(0)
                            resultado(3) = resultado(0)
                        Else
                            If (resultado(0) / 2) <= nExentos_t_t Then
                                resultado(1) = resultado(0) / 2
                                resultado(2) = resultado(0) / 2
                                resultado(3) = resultado(0) / 2
                            Else
                                resultado(1) = nExentos_t_t
                                resultado(2) = resultado(0) - nExentos_t_t
                                resultado(3) = nExentos_t_t
                            End If
                        End If

                        If AcumEx + resultado(3) > nExentos_t_t Then 'Aqui se separa las exentas de las gravadas SOLO SEMANAL
                            resultado(1) = nExentos_t_t - AcumEx
                            If resultado(1) < 0 Then resultado(1) = 0
                            resultado(3) = nExentos_t_t
                        Else
                            resultado(3) = AcumEx + resultado(3)
                        End If
                    End If
                End With
                Return resultado
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes captured fixed overtime (10C) and its exempt part, trimmed by the exempt amounts
    ''' already on concepts 10, 17 and 18, then adds that exempt part to EX10 and EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SalarioMinimo As Double
        Dim Exenta As Double
        Dim ExentaFija As Double


        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' Uncaptured 10C keeps all its previous values.
                        If mCONCEPTOS.Item("10C").Capturado Then
                            ' Cap1 hours at one seventh of the daily wage, doubled, e.g. 4 hours
                            ' at 350 give 400.
                            mCONCEPTOS.Item("10C").Total = (mCONCEPTOS.Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2)
                            mCONCEPTOS.Item("10C").Exento = 0
                            mCONCEPTOS.Item("10C").Gravado = 0

                            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Flat ceiling of 5 minimum wages, with no "Q" category case here.
                            ExentaFija = SalarioMinimo * 5

                            If mCONCEPTOS.Item("10C").Total <> 0 Then
                                ' At or below the minimum the whole amount is exempt and the check
                                ' against the other concepts is skipped.
                                If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                    mCONCEPTOS.Item("10C").Gravado = 0
                                Else
                                    If mCONCEPTOS.Item("10C").Total / 2 <= ExentaFija Then
                                        mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                    Else
                                        mCONCEPTOS.Item("10C").Exento = ExentaFija
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - ExentaFija
                                    End If

                                    ' Reads 10.Exento as filled by p_10_HORAS_EXTRAS_, so that
                                    ' routine must run first for its exempt part to count.
                                    Exenta = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento

                                    If Exenta > ExentaFija Then
                                        ' Reached only when Exenta exceeds ExentaFija, so the
                                        ' difference is negative and Max makes the exempt part 0
                                        ' and the whole total taxed, e.g. 1000 ceiling and 1200
                                        ' already exempt give 0.
                                        mCONCEPTOS.Item("10C").Exento = Max(0, ExentaFija - Exenta)
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    End If
                                End If
                                ' EXEN receives this exempt part on top of what p_10 added.
                                mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                            End If
                        End If 'Capturado
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Pays double shifts at two daily wages per shift in Cap1 plus the fixed amount in Cap2, all
    ''' taxed, and adds the result to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Turnos dobles
        Try
            With mCONCEPTOS
                ' Both branches compute Cap1 * 2 * SueldoDiario, which is 0 whenever Cap1 is 0,
                ' whether or not 15 was captured.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2)))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2)))
                End If
                ' Cap2 is added as a direct amount, e.g. 2 shifts at 400 plus 100 give 1700.
                .Item("15").Total += .Item("15").Cap2
                ' PGR1 is added to, not reset, so each call adds this total again.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' A captured bonus takes its amount from Cap2; otherwise the earlier Total is kept, and in
    ''' both cases it is all taxed.
    ''' </summary>
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Bonos Otorgados 16
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    'TASA 0%
                    .Item("16").Total = .Item("16").Cap2
                End If

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the holiday total to two daily wages per Cap1 day plus the Cap2 amount, replacing
    ''' anything p_10 added to 17.Total; Gravado is not set.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalMin As Double

        Try
            With mTRABAJADOR
                With mConceptos
                    With mPERIODO
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' E.g. 1 day at 400 plus 50 gives 850; Exento is zeroed, which p_10C then
                        ' reads.
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2
                        mCONCEPTOS.Item("17").Exento = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as the holiday routine applied to concept 18, replacing anything p_10 added to
    ''' 18.Total.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalMin As Double
        Try
            With mTRABAJADOR
                With mConceptos
                    With mPERIODO
                        SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' E.g. 2 days at 400 with no Cap2 give 1600; the zeroed Exento is read by
                        ' p_10C.
                        mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("18").Cap2
                        mCONCEPTOS.Item("18").Exento = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium (19) from one of three inputs chosen in order Cap3, Cap2, Cap1,
    ''' and stops early for workers with no days or for those excluded by parameters.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '    Descripcion.- Se realiza para cualquier frecuencia de pago

        Dim SalarioMinimo As Double
        Dim DiasAusencias As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mConceptos

                        ' Days in force minus absence days; when they cancel out the routine stops
                        ' and 19 keeps its earlier Total.
                        DiasAusencias = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total

                        If DiasAusencias = 0 Then Exit Function

                        ' Runs if any capture field is non-zero or 19 is marked captured; captured
                        ' with all three at 0 changes nothing.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                            ' Cap3 acts as a rate given per worker, e.g. 2 Sundays, 400 daily wage
                            ' and rate 0.25 give 200.
                            If .Item("19").Cap3 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Cap2 Sundays use the global PrimaDominical rate and skip the
                            ' exclusion checks that follow for Cap1.
                            ElseIf .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' The exclusion lists are searched for the value wrapped in
                                ' commas, so a list matches only entries that have a comma on both
                                ' sides, including the first and last.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then Exit Function
                                ' Workers whose first or second rest day is Sunday get no premium
                                ' from Cap1, and 19 keeps its earlier Total.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                ' E.g. Cap1 2, daily wage 400 and PrimaDominical 0.25 give 2 * 400
                                ' * 0.25 = 200; Exento and Gravado are not set by this routine.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            End If
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
        Exit Function

    End Function
    ''' <summary>
    ''' Computes vacation pay (20) from captured days or amount, or else from the vacation days in
    ''' DVAC, and marks all of it as taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        'vacaciones
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' For a captured concept, Cap1 days at the daily wage win over the Cap2
                    ' amount, and the days are copied to DVAC.Cap1.
                    If mCONCEPTOS.Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' Captured with Cap1 at 0: Cap2 is taken as the amount itself, even
                            ' when it is 0.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' Not captured: DVAC days are priced at the daily wage and copied back to
                    ' Cap1, e.g. 6 days at 400 give 2400; with no DVAC days the earlier Total
                    ' stays.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' Gravado is recomputed even when Total was left unchanged, so it always
                    ' matches the current Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

End Class
