' Computes payroll concept amounts for one worker in one period. Each result is written as Total,
' Exento and Gravado into a shared concept collection keyed by short codes, and most totals are
' added into the "PGR1" accumulator. In most routines a captured value (Cap1, Cap2 or Cap3) takes
' precedence over a derived amount, and the derived amount is usually the daily wage times a day
' count held in another concept. The overtime routine sums the worker's overtime records and
' splits the hours into a double-pay band and a triple-pay band. It then calls private helpers
' that each return a small array of paid, exempt and taxable amounts, capping the exemption
' against a minimum-wage base. Because routines read totals left by others ("DVIG", "DPXP",
' "DPEND") and add to "PGR1" with +=, they rely on being called once each, in a consistent order,
' within one calculation pass.
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.Class1

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Salary concept "01". A captured Cap1 is a day count, paid as daily wage times days (7 days
    ''' at 300 gives 2100), while a captured Cap2 is taken as a flat amount. When nothing is
    ''' captured, the day count comes from "DVIG".
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Writing the captured day count back into "DVIG" lets any routine
                            ' that reads "DVIG" later see the same days that were paid here.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 is overwritten with the day count actually used, so the concept
                        ' shows the days behind the computed amount.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    ' Salary has no exempt part, so the whole total is taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' The total is added, not assigned, so running this routine twice in one pass
                    ' would count the salary twice in "PGR1".
                    .Item("PGR1").Total += .Item("01").Total

                End With

            End With

        Catch err As Exception
            ' The error is only shown, not rethrown, so the caller goes on with whatever concept
            ' values were already written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave "02P" is paid as daily wage times the day count in "DPXP" (3 days at 300
    ''' gives 900). A captured Cap1 is taken as the amount itself, and zero means nothing is paid.
    ''' Unlike most routines here, the result is not added to "PGR1".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors the "DPXP" days so the concept records the count that produced
                    ' the amount.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes the total, whether or not the concept is
    ''' flagged as captured; with Cap1 = 0 and Cap2 = 500 the total is 500. If all three are zero,
    ''' Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' Total is final at this point, so adding it to "PGR1" before setting Exento gives
                ' the same result as adding it afterwards.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch err As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is a count multiplied by the global rate gPARAMS02.CuartosExtras (3 at a
    ''' rate of 150 gives 450). When the concept is not captured, or Cap1 is zero, Total is left as
    ''' it was and still goes into "PGR1".
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is copied as the amount even if it is zero; otherwise the existing total
    ''' is kept.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending-days pay "05" is daily wage times the day count stored in "DPEND". That count is
    ''' either captured or derived from the worker's last movement, and a captured "05" Cap2
    ''' overrides both.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured count of zero leaves "DPEND" and "05" untouched here.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total

                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Days are derived only for a worker with nothing paid in the previous period
                    ' whose last movement code is "A" or "R". The movement date must also fall
                    ' inside the previous period, which the next test checks.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff counts whole days from the movement date up to the start of
                            ' the current period. A movement on the 10th with a period starting on
                            ' the 16th gives 6 days, which at a daily wage of 250 pays 1500.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    End If
                End If
                ' A captured "05" replaces any amount computed above with Cap2, even when Cap2 is
                ' zero.
                If .Item("05").Capturado Then
                    .Item("05").Total = .Item("05").Cap2
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions use the first nonzero of Cap1, Cap2, Cap3; if all are zero, the previous total
    ''' stays and is still added to "PGR1".
    ''' </summary>
    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overtime, festive-day and rest-day pay, built from the worker's overtime records. When no
    ''' collection is passed, the routine returns without touching any concept.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then
            Exit Function

        End If

        Try
            Dim H01Pendientes As Double
            Dim H02Pendientes As Double

            Dim MontoHrs17_01 As Double
            Dim MontoExentoHrs17_01 As Double
            Dim MontoHrs17_02 As Double
            Dim MontoExentoHrs17_02 As Double
            Dim MontoHrs18_01 As Double
            Dim MontoExentoHrs18_01 As Double
            Dim MontoHrs18_02 As Double
            Dim MontoExentoHrs18_02 As Double

            Dim HorasExtrasDobles_() As Double
            Dim Festivos_() As Double
            Dim Festivo_(3) As Double
            Dim Horas11Capturadas As Double

            With mCONCEPTOS
                ' "10", "EX10", "11" and "BIMS" are cleared because everything below adds to them
                ' with +=.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0

                ' The captured triple-hour count is saved before Cap1 is cleared, because Cap1 is
                ' rebuilt below from the hours actually paid.
                Horas11Capturadas = .Item("11").Cap1
                .Item("11").Cap1 = 0
                .Item("11").Total = 0

                .Item("BIMS").Total = 0
            End With

            ' hrx is a scratch accumulator that holds the sums of all records; it is not stored
            ' anywhere.
            Dim hrx As New CLS_TIEMPoEXTRA

            For Each hr As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                hrx.DescansoActuales += hr.DescansoActuales
                hrx.DescansoAnteriores += hr.DescansoAnteriores
                hrx.DescansoTotal += hr.DescansoTotal
                hrx.FestivoActual += hr.FestivoActual
                hrx.FestivoAnteriores += hr.FestivoAnteriores
                hrx.FestivoTotal += hr.FestivoTotal
                hrx.HorasExtraActuales += hr.HorasExtraActuales
                hrx.HorasExtraAnteriores += hr.HorasExtraAnteriores
                hrx.HorasExtraTotales += hr.HorasExtraTotales
                hrx.ClavePeriodo = hr.ClavePeriodo
                ' hrx.Total is used as a counter: it grows by one each time a record's Semana
                ' differs from the one before it, starting from the new accumulator's own Semana.
                ' It is read once for the exemption multiplier and then cleared.
                hrx.Total += IIf(hrx.Semana <> hr.Semana, 1, 0)
                hrx.Semana = hr.Semana
            Next

            Dim HorasExtraEntre As Double = 0
            ' Up to 18 hours are paid double and any hours beyond that are paid triple; 22 hours
            ' become 18 double and 4 triple.
            Dim CoeficienteDivisor As Integer = 18
            ' The exemption multiplier is 2 when the week counter is above zero and 1 otherwise.
            ' The helpers scale their minimum-wage exempt base by this value.
            Dim Exentos17_18 As Double = IIf(hrx.Total > 0, 2, 1)

            hrx.Total = 0

            ' The branch depends on hrx.IsSemanaTrunca, which the loop never assigns. Its value
            ' therefore comes from the new CLS_TIEMPoEXTRA itself. When false, current-period
            ' hours and days are used; otherwise, previous-period ones are used.
            If hrx.IsSemanaTrunca = False Then
                If hrx.HorasExtraActuales > CoeficienteDivisor Then
                    Dim HorasExtraEntre_ As Double = CoeficienteDivisor
                    ' The helper returns paid, exempt and taxable amounts in slots 0, 1 and 2.
                    ' Only the taxable slot goes into "PGR1", while the paid amount goes to "10"
                    ' and the exempt amount to "EX10".
                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, 0, Exentos17_18)
                    With mCONCEPTOS
                        .Item("10").Cap1 += HorasExtraEntre_
                        .Item("10").Total += HorasExtrasDobles_(0)

                        .Item("EX10").Total += HorasExtrasDobles_(1)

                        .Item("PGR1").Total += HorasExtrasDobles_(2)

                        .Item("10").Exento += HorasExtrasDobles_(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With
                    ' The hours over 18 become triple hours, unless a triple count was captured,
                    ' in which case that count replaces them. With 22 actual hours and 3 captured,
                    ' 3 triple hours are paid.
                    HorasExtraEntre_ = hrx.HorasExtraActuales - CoeficienteDivisor
                    If Horas11Capturadas <> 0 Then
                        HorasExtraEntre_ = Horas11Capturadas
                    End If

                    Dim HorasExtrasTriples_() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraEntre_)
                    With mCONCEPTOS
                        .Item("11").Cap1 += HorasExtraEntre_
                        .Item("11").Total += HorasExtrasTriples_(0)

                        .Item("PGR1").Total += HorasExtrasTriples_(2)

                        ' The triple helper leaves the exempt slot at zero, so triple hours are
                        ' fully taxable.
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End With
                Else
                    ' With 18 hours or fewer, all hours are paid double; triple hours are paid
                    ' only if a count was captured.
                    Dim HorasExtraEntre_ As Double = hrx.HorasExtraActuales
                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, 0, Exentos17_18)
                    With mCONCEPTOS
                        .Item("10").Cap1 += HorasExtraEntre_
                        .Item("10").Total += HorasExtrasDobles_(0)

                        .Item("EX10").Total += HorasExtrasDobles_(1)

                        .Item("PGR1").Total += HorasExtrasDobles_(2)

                        .Item("10").Exento += HorasExtrasDobles_(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With
                    If Horas11Capturadas <> 0 Then
                        HorasExtraEntre_ = Horas11Capturadas
                        Dim HorasExtrasTriples_() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraEntre_)
                        With mCONCEPTOS
                            .Item("11").Cap1 += HorasExtraEntre_
                            .Item("11").Total += HorasExtrasTriples_(0)

                            .Item("PGR1").Total += HorasExtrasTriples_(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End With
                    End If

                End If
                ' A captured "17" Cap2 sets the festive total directly. The exempt part is still
                ' computed from the current festive days, and Cap1 is not updated.
                If mCONCEPTOS.Item("17").Cap2 <> 0 Then
                    HorasExtraEntre = hrx.FestivoActual
                    ' The exempt amount already used by double hours is passed as MontoAnterior.
                    Festivos_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, HorasExtrasDobles_(1), Exentos17_18)
                    With mCONCEPTOS
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += Festivos_(1)

                        .Item("PGR1").Total += Festivos_(2)
                        .Item("17").Exento += Festivos_(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With

                Else
                    HorasExtraEntre = hrx.FestivoActual
                    Festivos_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, HorasExtrasDobles_(1), Exentos17_18)
                    With mCONCEPTOS
                        .Item("17").Cap1 += HorasExtraEntre
                        .Item("17").Total += Festivos_(0)
                        .Item("EX17").Total += Festivos_(1)

                        .Item("PGR1").Total += Festivos_(2)
                        .Item("17").Exento += Festivos_(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End If

                ' For rest days, the exempt amounts already taken by double hours and festive days
                ' are passed as MontoAnterior, which shrinks the rest-day exempt cap. With a base
                ' of 1000 and 600 already exempt, only 400 remains.
                HorasExtraEntre = hrx.DescansoActuales

                Dim Descansos_() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, HorasExtrasDobles_(1) + Festivos_(1), Exentos17_18)
                With mCONCEPTOS
                    .Item("18").Cap1 += HorasExtraEntre
                    .Item("18").Total += Descansos_(0)

                    .Item("EX18").Total += Descansos_(1)

                    .Item("PGR1").Total += Descansos_(2)
                    .Item("18").Exento += Descansos_(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            Else
                ' This branch uses previous-period hours. The double-hour helper is called twice:
                ' the first call's results are kept in locals, and the second call's array is the
                ' one booked to "10", "EX10" and "PGR1".
                If hrx.HorasExtraAnteriores > CoeficienteDivisor Then
                    Dim HorasExtraEntre_ As Double = CoeficienteDivisor
                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, 0, Exentos17_18)
                    MontoHrs17_01 = HorasExtrasDobles_(0)
                    MontoExentoHrs17_01 = HorasExtrasDobles_(1)
                    H01Pendientes = HorasExtrasDobles_(2)

                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, MontoExentoHrs17_01, Exentos17_18)

                    With mCONCEPTOS
                        .Item("10").Cap1 += HorasExtraEntre_
                        .Item("10").Total += HorasExtrasDobles_(0)

                        .Item("EX10").Total += HorasExtrasDobles_(1)

                        .Item("PGR1").Total += HorasExtrasDobles_(2)
                        .Item("10").Exento += HorasExtrasDobles_(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With

                    HorasExtraEntre_ = hrx.HorasExtraAnteriores - CoeficienteDivisor
                    Dim HorasExtrasTriples_() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraEntre_)
                    MontoHrs17_02 = HorasExtrasTriples_(0)
                    MontoExentoHrs17_02 = HorasExtrasTriples_(1)
                    H02Pendientes = HorasExtrasTriples_(2)
                    ' Here the triple amount goes only to "11"; it is not added to "PGR1", and the
                    ' captured triple count is not used.
                    With mCONCEPTOS
                        .Item("11").Cap1 += HorasExtraEntre_
                        .Item("11").Total += HorasExtrasTriples_(0)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End With
                Else
                    Dim HorasExtraEntre_ As Double = hrx.HorasExtraAnteriores
                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, 0, Exentos17_18)
                    MontoHrs17_01 = HorasExtrasDobles_(0)
                    MontoExentoHrs17_01 = HorasExtrasDobles_(1)
                    H01Pendientes = HorasExtrasDobles_(2)

                    HorasExtrasDobles_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraEntre_, MontoExentoHrs17_01, Exentos17_18)

                    With mCONCEPTOS
                        .Item("10").Cap1 += HorasExtraEntre_
                        .Item("10").Total += HorasExtrasDobles_(0)

                        .Item("EX10").Total += HorasExtrasDobles_(1)

                        .Item("PGR1").Total += HorasExtrasDobles_(2)
                        .Item("10").Exento += HorasExtrasDobles_(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With
                End If


                ' When "17" Cap2 is captured, no festive helper runs, so Festivo_ keeps its
                ' initial zeros. That makes the festive exemption passed to the rest-day helper
                ' below zero.
                If mCONCEPTOS.Item("17").Cap2 <> 0 Then
                    mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2
                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                Else

                    HorasExtraEntre = hrx.FestivoAnteriores
                    ' As in the double-hour case, the helper is called twice, and only the second
                    ' result is booked.
                    Festivo_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, HorasExtrasDobles_(1), Exentos17_18)

                    MontoHrs17_01 = Festivo_(0)
                    MontoExentoHrs17_01 = Festivo_(1)
                    H01Pendientes = Festivo_(2)

                    Festivo_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, MontoHrs17_01, Exentos17_18)

                    With mCONCEPTOS
                        .Item("17").Cap1 += HorasExtraEntre
                        .Item("17").Total += Festivo_(0)

                        .Item("EX17").Total += Festivo_(1)
                        .Item("PGR1").Total += Festivo_(2)
                        .Item("17").Exento += Festivo_(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With

                End If

                ' Previous-period rest days are used, and their exempt cap is reduced by the
                ' double-hour and festive exemptions already taken.
                HorasExtraEntre = hrx.DescansoAnteriores

                Dim Descansos_() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtraEntre, HorasExtrasDobles_(1) + Festivo_(1), Exentos17_18)
                MontoHrs17_01 = Descansos_(0)
                MontoExentoHrs17_01 = Descansos_(1)
                H01Pendientes = Descansos_(2)

                With mCONCEPTOS
                    .Item("18").Cap1 += HorasExtraEntre
                    .Item("18").Total += Descansos_(0)

                    .Item("EX18").Total += Descansos_(1)

                    .Item("PGR1").Total += Descansos_(2)
                    .Item("18").Exento += Descansos_(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With

            End If


            ' "EXEN" collects the exempt totals of the double, festive and rest-day concepts,
            ' adding to whatever it already held.
            With mCONCEPTOS
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch err As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-hour pay is the daily wage divided by 8, times 3, times the hours; a daily wage of
    ''' 400 and 2 hours give 50 × 3 × 2 = 300. The same amount goes into the paid and taxable slots,
    ''' while the exempt slot stays zero. Zero or negative hours return all zeros, and an exception
    ''' returns Nothing after the message.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim RetVariables(3) As Double
        Try
            ' Horas Extras Triples

            With mTRABAJADOR

                If Horas > 0 Then
                    RetVariables(0) = (.SueldoDiario / 8) * 3 * Horas
                    RetVariables(2) = RetVariables(0)
                    RetVariables(2) = RetVariables(0)
                End If
                Return RetVariables
            End With

        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay is the daily wage divided by 8, times 2, times the hours. A worker earning
    ''' no more than the minimum wage has the whole amount exempt and a taxable slot of zero.
    ''' Otherwise, half of the amount is exempt up to the base and the rest is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim RetVariables(3) As Double
        Try
            ' Horas Extras Dobles Prometidas

            Dim Salario As Double
            Dim BaseMontoExento As Double
            With mTRABAJADOR
                If Horas > 0 Then

                    Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The exempt base is five days of minimum wage times the multiplier; a minimum
                    ' of 200 with a multiplier of 1 gives 1000.
                    BaseMontoExento = Salario * 5 * nExentos

                    RetVariables(0) = (.SueldoDiario / 8) * 2 * Horas
                    If .SueldoDiario <= Salario Then
                        RetVariables(1) = RetVariables(0)
                    Else
                        ' With a base of 1000 and a daily wage of 400, 10 hours pay 1000, whose
                        ' half (500) fits the base, so 500 is exempt and 500 taxable. 30 hours pay
                        ' 3000, whose half (1500) exceeds the base, so 1000 is exempt and 2000
                        ' taxable.
                        If RetVariables(0) / 2 <= BaseMontoExento Then
                            RetVariables(1) = RetVariables(0) / 2

                            RetVariables(2) = RetVariables(0) / 2
                        Else
                            RetVariables(1) = BaseMontoExento
                            RetVariables(2) = RetVariables(0) - BaseMontoExento

                        End If
                    End If
                End If
                Return RetVariables

            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is the full daily wage times 2 times the days, with no division by 8. The
    ''' exempt rules match the double-hour helper, except that the cap is first reduced by
    ''' MontoAnterior.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim RetVariables(3) As Double
        Try

            Dim Salario As Double
            Dim BaseMontoExento As Double
            With mTRABAJADOR
                If Dias > 0 Then

                    Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap is floored at zero, so once earlier concepts have used the whole
                    ' base, every amount above the minimum-wage test becomes taxable. With a base
                    ' of 1000 and 1200 already exempt, the cap is 0.
                    BaseMontoExento = Salario * 5 * nExentos - MontoAnterior
                    If BaseMontoExento < 0 Then BaseMontoExento = 0

                    RetVariables(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= Salario Then
                        RetVariables(1) = RetVariables(0)
                    Else
                        If RetVariables(0) / 2 <= BaseMontoExento Then
                            RetVariables(1) = RetVariables(0) / 2

                            RetVariables(2) = RetVariables(0) / 2
                        Else
                            RetVariables(1) = BaseMontoExento
                            RetVariables(2) = RetVariables(0) - BaseMontoExento

                        End If
                    End If
                End If
                Return RetVariables

            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Festive-day pay is the full daily wage times 2 times the days. The exempt cap is scaled by
    ''' the day count rounded up rather than by the multiplier passed in, and MontoAnterior does not
    ''' reduce it.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim RetVariables(3) As Double
        Try
            Dim Salario As Double
            Dim BaseMontoExento As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Any fractional day rounds up: 2.5 days give 3, so with a minimum wage of 200
                    ' the base is 3000. A daily wage of 400 then pays 2000, of which half (1000)
                    ' fits the base, giving 1000 exempt and 1000 taxable.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    BaseMontoExento = Salario * 5 * nExentos

                    RetVariables(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= Salario Then
                        RetVariables(1) = RetVariables(0)
                    Else
                        If RetVariables(0) / 2 <= BaseMontoExento Then
                            RetVariables(1) = RetVariables(0) / 2
                            RetVariables(2) = RetVariables(0) / 2
                        Else
                            RetVariables(1) = BaseMontoExento
                            RetVariables(2) = RetVariables(0) - BaseMontoExento
                        End If
                    End If
                End If
                Return RetVariables
            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance "12" uses the first nonzero of Cap1, Cap2, Cap3 and is fully taxable.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus "13" follows the same first-nonzero rule; with all three captures at zero, the earlier
    ''' total is kept and added again to "PGR1".
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Special bonus "13A" uses the same first-nonzero rule, with no exempt part.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & err.Message)
        End Try
    End Function

End Class
