' Computes a worker's termination settlement by filling the Total, Exento and Gravado values of
' concepts in a shared collection keyed by concept code, and by adding to running accumulators
' such as PGR1, PGR2, PERC and EXEN. ProcesarCalculoFiniquito drives the run in a fixed order: day
' counts, perceptions, the exempt split for severance, the shared perception step and totals, then
' tax and deductions. Each later step reads totals that an earlier step wrote. The accumulators
' grow with +=, so calling a step twice adds its amount twice. Each step in this file traps its
' own exceptions, shows them in a message box and keeps whatever values it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Consoft.BDConn

Partial Public Class CLS_FLAMENCO_fin
    Inherits CLS_FLAMENCO
    ''' <summary>
    ''' Handles overtime. Concept 10 is paid at double the hourly rate and concept 11 at triple it;
    ''' concepts 17 and 18 are paid at double the daily wage per captured unit. The exempt parts of
    ''' 10, 17 and 18 share one cap, TEDFEX, which is used up in that order. Those exempt parts go
    ''' to EX10, EX17 and EX18 and finally into EXEN, and the taxable remainders are added to PGR1.
    ''' The mCONCEPTOSHrs collection is not read.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' These are reset so that an uncaptured 10 or 11 contributes zero, and so that
                ' EX10 starts from zero before its share of the cap is counted against 17 and 18.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The cap multiplier is 1 when concept 10's Cap1 is below 9 and 2 otherwise: Cap1
                ' = 6 gives 1, and Cap1 = 12 gives 2. It is taken from Cap1 even when 10 is not
                ' captured, and it is reused for 17 and 18.
                Dim PctHrsExtras As Integer = CInt(IIf(.Item("10").Cap1 < 9, 1, 2))
                If .Item("10").Capturado Then
                    Dim SMZdf As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    ' TEDFEX is five times the minimum wage times the multiplier: a minimum wage
                    ' of 200 with multiplier 1 gives 1000.
                    Dim TEDFEX As Double = SMZdf * 5 * PctHrsExtras     'TOPE EXTRAS
                    ' The hourly rate is the daily wage over 8. That rate is doubled and
                    ' multiplied by the hours in Cap1: a daily wage of 400 and 6 hours give
                    ' 400/8*2*6 = 600.
                    .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1

                    ' A worker earning no more than the minimum wage has the whole amount exempt,
                    ' with no cap applied and nothing added to PGR1.
                    If TRABAJADOR.SueldoDiario <= SMZdf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    ' Otherwise half the amount is exempt if that half fits under the cap. Here
                    ' 600/2 = 300 <= 1000, so EX10 = 300, PGR1 grows by 300 and Gravado is 300.
                    ElseIf .Item("10").Total / 2 <= TEDFEX Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2

                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' When half exceeds the cap, only TEDFEX is exempt and the rest is
                        ' taxable: a Total of 3000 with a cap of 1000 gives EX10 = 1000 and PGR1
                        ' += 2000.
                        .Item("EX10").Total = TEDFEX
                        .Item("PGR1").Total += (.Item("10").Total - TEDFEX)

                        .Item("10").Exento = TEDFEX
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                ' Concept 11 is fully taxable at three times the hourly rate: a daily wage of 400
                ' and 2 hours give 400/8*3*2 = 300, all of it added to PGR1.
                If .Item("11").Capturado Then    'doblesextras
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concepts 17 and 18 repeat the same three-way split as concept 10. Their cap test
                ' also counts the exempt amounts already granted, so the three concepts together
                ' share one TEDFEX.
                If .Item("17").Capturado Then
                    Dim SMZdf As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    Dim TEDFEX As Double = SMZdf * 5 * PctHrsExtras

                    ' Unlike concept 10, the amount is the full daily wage doubled for each unit
                    ' in Cap1, not an hourly rate.
                    .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    If TRABAJADOR.SueldoDiario <= SMZdf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= TEDFEX Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2

                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else


                        ' The exempt part is what remains of the cap after EX10: 1000 - 300 = 700
                        ' is exempt, and 1600 - 700 = 900 goes to PGR1.
                        .Item("EX17").Total = TEDFEX - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)

                        .Item("17").Exento = TEDFEX - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                If .Item("18").Capturado Then
                    Dim SMZdf As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    Dim TEDFEX As Double = SMZdf * 5 * PctHrsExtras

                    .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If TRABAJADOR.SueldoDiario <= SMZdf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= TEDFEX Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2

                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Continuing the example, the cap is already used up (300 + 700 = 1000),
                        ' so EX18 is 0 and all of 18 becomes taxable.
                        .Item("EX18").Total = TEDFEX - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)

                        .Item("18").Exento = TEDFEX - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

                ' EXEN is added to rather than reset, so it also keeps exempt amounts written by
                ' other steps.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay. It is either a captured value, or the days accrued since
    ''' the last work anniversary times the daily wage. Either way the whole amount is taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'DIAS PENDIENTES
            'VERIFICAR LA FECHA DE INICIO Y FECHA DE FIN PARA CALCULAR LOS DIAS PENDIENTES DE VACACIONES
            ' prestacion.Vacaciones/365*dias2-vacaciones
            With mCONCEPTOS
                ' A captured Cap1 is a day count multiplied by the daily wage; otherwise Cap2 is
                ' taken as a ready amount, and if both are zero the Total is 0. Example: Cap1 = 4
                ' and a daily wage of 500 give 2000.
                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("20").Cap2 <> 0 Then
                            .Item("20").Total = .Item("20").Cap2
                        Else
                            .Item("20").Total = 0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                Else
                    Dim d As Double
                    Dim vacaciones As Double

                    Dim prima As Double
                    Dim Proporcional As Double
                    Dim DiasTrab As Integer
                    ' The anniversary is worked out from the current date, not from the
                    ' termination date, so it is moved back a year when the termination falls
                    ' before it.
                    Dim FechaAniversario As Date = Me.fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                    If mTRABAJADOR.FechaBaja < FechaAniversario Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If
                    ' DateDiff counts the days between the two dates, and the +1 includes both
                    ' ends: a termination 91 days after the anniversary gives 92 days.
                    DiasTrab = DateDiff(DateInterval.Day, FechaAniversario, mTRABAJADOR.FechaBaja) + 1
                    ' The daily accrual is the yearly vacation entitlement over 365. An
                    ' entitlement of 12 days over 92 days gives 12/365*92 ≈ 3.02 days, or about
                    ' 1512.33 at a daily wage of 500.
                    vacaciones = mTRABAJADOR.PrestacionVacaciones / 365
                    d = vacaciones * DiasTrab
                    Proporcional = d * mTRABAJADOR.SueldoDiario

                    prima = (Proporcional + .Item("20").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 receives the computed day count, so a later read of Cap1 sees days, the
                    ' same unit a capture would use.
                    .Item("20").Cap1 = d
                    .Item("20").Total = Proporcional
                    .Item("PGR1").Total += Proporcional
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_20_VACACIONES_prop_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 either from a captured amount or from a day count. The day count runs
    ''' from the start of the termination year, or from the hire date if that is later, to the
    ''' termination date, less counted absences. The result is then split. The exempt part is capped
    ''' at thirty minimum wages minus what was already exempt this year, and the rest is added to
    ''' PGR2.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Aguinaldo As Double
            Dim TotAguinaldo As Double
            Dim dias As Int32
            Dim inicio As DateTime

            ' Unlike concepts 20 and 32, a captured Cap1 here is taken as an amount, not as days
            ' to multiply by the daily wage.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                ' The period starts on 1 January of the termination year.
                inicio = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                ' A worker hired during the termination year is counted from the hire date instead
                ' of from the first day of the year.
                If mTRABAJADOR.FechaIngreso >= inicio Then
                    inicio = mTRABAJADOR.FechaIngreso
                End If


                Dim Afiltro As String
                Dim top As Integer
                Dim total As Integer


                ' Only absence rows dated inside the counted range and typed with one of the five
                ' listed codes reduce the day count. If the absence table is Nothing, top keeps
                ' its default of 0.
                Dim ausentismos As DataTable = mTRABAJADOR.GetAusentismos()
                If Not (ausentismos Is Nothing) Then
                    ' The dates are written month/day/year between # marks, which is the date
                    ' literal form that DataTable.Select filter expressions read.
                    Afiltro = "(fecha_ausentismo>=#" + Format(inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" + Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S','I'))"
                    Dim dsAusentismo As DataRow()


                    dsAusentismo = ausentismos.Select(Afiltro)
                    ' Each matching row counts as one day, so two rows on the same date subtract
                    ' two days.
                    top = dsAusentismo.Length
                End If

                ' Absences are subtracted before the inclusive +1 is added. Example: 89 days
                ' between the dates and 3 absences give 89 - 3 + 1 = 87 days.
                total = DateDiff(DateInterval.Day, inicio, mTRABAJADOR.FechaBaja)
                'CORRECION
                total = total - top
                ' A termination date before the start date yields zero days rather than a negative
                ' count.
                If mTRABAJADOR.FechaBaja >= inicio Then
                    total = total + 1
                Else
                    total = 0
                End If

                ' The yearly entitlement over 365 gives the days earned per day counted: 15/365 *
                ' 87 ≈ 3.575 days, so at a daily wage of 500 the Total is about 1787.67.
                Aguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                dias = total

                TotAguinaldo = Aguinaldo * dias * mTRABAJADOR.SueldoDiario
                mCONCEPTOS.Item("30").Cap1 = Aguinaldo * dias
                mCONCEPTOS.Item("30").Total = TotAguinaldo
            End If

            'actualizando el salario minimo zona

            Dim SMZdf As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The exempt limit is thirty times the minimum wage, less the EX30 amount already
            ' accumulated this year, and never below zero. A minimum wage of 200 gives 6000, and
            ' 1000 already exempt leaves 5000.
            SMZdf -= mANUALES.Item("EX30").AcumuladoAnual    'considerando que tiene un acumulado
            SMZdf = IIf(SMZdf < 0, 0, SMZdf)
            ' This split runs for both captured and computed totals. An amount above the limit is
            ' divided: 7000 against 5000 gives EX30 = 5000 and PGR2 += 2000. An amount at or below
            ' the limit is wholly exempt and adds 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > SMZdf Then
                mCONCEPTOS.Item("EX30").Total = SMZdf
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = SMZdf
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else

                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32 from, in order, a captured value, then the settlement's amount, months (30
    ''' days each) or days; when it is computed, Cap1 ends as a day count. Exento and Gravado are
    ''' left for c_EXENTOS_INDEMNIZACION_, and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'GRATIFICACION RETIRO
            If mCONCEPTOS.Item("32").Capturado Then
                ' A captured Cap1 means days times the daily wage; otherwise Cap2 is the amount;
                ' otherwise the Total is 0.
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("32").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                    Else
                        mCONCEPTOS.Item("32").Total = 0
                    End If
                End If
            Else
                ' An amount is converted back to days by dividing by the daily wage: 15000 at 500
                ' a day gives Cap1 = 30. When the amount, months and days are all zero, Cap1 and
                ' Total keep their previous values.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months become days at 30 each: 3 months give Cap1 = 90 and, at 500 a day,
                    ' Total = 45000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32_GRATIFICACION_RETIRO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same precedence as concept 32, but for concept 32A and the settlement's Antiguedad
    ''' amount, months and days. Its exempt split also happens later, in c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'MCONPCEPTOS 32 Y 32 DE INDEMINIZACION

            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32A_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 33 limits the daily wage it uses to twice the minimum wage. A computed value
    ''' multiplies that capped wage by the settlement's PrimaAntiguedad days and by the worker's
    ''' Antiguedad. Captured Cap1 days use the capped wage too, while a captured Cap2 is taken as it
    ''' is.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'PRIMA ANTUGUEDAD  33
        'VALOR 12 DIAS
        'si el Técnico trabaja 5 días a la semana, éste se beneficiará del tope de 12 días de salario
        'si la prima supera 12 días de salario mínimo, hay que realizar un tratamiento por separado,
        'no se podra usar zona porque el salario minimo de zona nunca supera 12 dias
        Try
            ' The minimum wage is fetched before the branch because the captured-days path and the
            ' computed path apply the same cap.
            Dim SMZdf As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' Example: a minimum wage of 200 caps the wage at 400, so a daily wage of 500
                    ' with Cap1 = 10 gives 4000, while a daily wage of 350 gives 3500.
                    If mTRABAJADOR.SueldoDiario > SMZdf * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SMZdf * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                If mTRABAJADOR.SueldoDiario > SMZdf * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Example: a capped wage of 400, 12 days per year and an Antiguedad of 3.5
                    ' give 400 * 12 * 3.5 = 16800. Cap1 stores the 12 days per year, not the total
                    ' number of days.
                    mCONCEPTOS.Item("33").Total = SMZdf * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else

                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 40 from a captured Cap1 or from a rule chosen by worker type. In both cases the
    ''' amount is fully taxable and is added to PGR1 and PERC.
    ''' </summary>
    Public Overloads Function p_40_PREMIO_PUNTUALIDAD_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else
                    Dim TopeVig As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' These types always receive the amount as concepts 01 plus 05 times the
                    ' configured factor, so 01 and 05 must already be computed. With 01 + 05 =
                    ' 6000 and a factor of 0.1, the amount is 600.
                    If mTRABAJADOR.TipoTrabajador.Trim() = "CA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CG" Or mTRABAJADOR.TipoTrabajador.Trim() = "CH" Or mTRABAJADOR.TipoTrabajador.Trim() = "CI" Then
                        .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim() = "CB" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim() = "CC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CD" Or mTRABAJADOR.TipoTrabajador.Trim() = "CE" Or mTRABAJADOR.TipoTrabajador.Trim() = "CF" Then
                        ' These types get the same amount only when
                        ' fnGetFaltasPremioPuntualidadAsistencia counts fewer than 2 absences
                        ' between the period's cut-off dates.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If

                    ' SA and SB types need zero absences. Their amount is a fixed factor per day
                    ' in DVIG, with the larger factor for the one listed position code: 15 days
                    ' give 9.33 * 15 = 139.95 or 6.66 * 15 = 99.9.
                    If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            If mTRABAJADOR.ClavePuesto.Trim() = "0605" Then
                                .Item("40").Total = 9.33 * .Item("DVIG").Total
                            Else
                                .Item("40").Total = 6.66 * .Item("DVIG").Total
                            End If
                        End If

                    End If

                    ' For a worker type that matches none of the rules, or one that fails the
                    ' absence test, Total keeps the value it had, and that value is still added to
                    ' the accumulators.
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_FIN_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 41 follows the same type rules as concept 40, using the attendance factors. A
    ''' nonzero Cap1 is used even when the concept is not marked as captured, and Cap2 and Cap3 are
    ''' fallbacks in that order.
    ''' </summary>
    Public Overloads Function p_41_PREMIO_ASISTENCIA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 wins whenever it is nonzero or the concept is captured, so a captured
                ' concept with Cap1 = 0 gets a Total of 0 even if Cap2 holds a value.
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
                    Dim TopeVig As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    If mTRABAJADOR.TipoTrabajador.Trim() = "CA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CG" Or mTRABAJADOR.TipoTrabajador.Trim() = "CH" Or mTRABAJADOR.TipoTrabajador.Trim() = "CI" Then
                        .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim() = "CB" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim() = "CC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CD" Or mTRABAJADOR.TipoTrabajador.Trim() = "CE" Or mTRABAJADOR.TipoTrabajador.Trim() = "CF" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp

                        End If
                    End If

                    If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            ' SA and SB types use their own factor, PremioAsistenciaSp, applied to
                            ' 01 plus 05 instead of the per-day amounts used for concept 40.
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                        End If

                    End If
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_FIN_ : " + ex.Message)
        End Try
    End Function
    'referencia de liquidacion de fondo de ahorro
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 44 is a captured amount, or else the balance of saldo 54 plus this run's
            ' concept 42 Total. All of it is exempt and mirrored to EX44.
            With mCONCEPTOS.Item("44")

                If .Capturado Then
                    If .Cap1 <> 0 Then ' VALOR CAPTURADO EN LA PANTALLA DE CONCEPTOS 
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    ' Exento is added to rather than set, so any exempt amount already on 44 stays
                    ' and the captured Total is added on top.
                    .Exento += .Total
                    'SE DA DE ALTA EL MISMO VALOR
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When no 54 balance exists, Total and Exento keep their earlier values and
                    ' concept 42 is still added. Concept 42 must therefore be computed before this
                    ' step.
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Example: a balance of 8000 and a concept 42 of 400 give Total = Exento =
                    ' EX44 = 8400.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same rules as concept 44 to concept 44A and saldo 54A. Both methods write EX44,
    ''' and ProcesarCalculoFiniquito calls this one second, so after both run EX44 holds the value
    ''' written here.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado Then
                    If .Cap1 <> 0 Then ' VALOR CAPTURADO EN LA PANTALLA DE CONCEPTOS 
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento += .Total
                    'SE DA DE ALTA EL MISMO VALOR
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not (mSALDOS.Item("54A") Is Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 70 takes Cap1 when captured; otherwise its existing Total is kept. Either way the
    ''' Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax concept 51. A nonzero Cap1 is used directly: a positive value goes to 51 and a
    ''' negative one to 51A. Otherwise the tax is read from a table on the month's taxable base, and
    ''' the amount already withheld this month is subtracted.
    ''' </summary>
    Public Overloads Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS


                ' Example: Cap1 = -250 sets 51 to 0 and 51A to -250, while Cap1 = 250 sets 51 to
                ' 250 and 51A to 0.
                If .Item("51").Cap1 <> 0 Then
                    If .Item("51").Cap1 > 0 Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51").Cap1
                    End If
                Else
                    ' DiasPer is the number of days in this run, from DVIG, DIAS and DPEND. It is
                    ' used only to scale a captured PGR1.
                    Dim DiasPer As Double = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                    Dim DSDRISPT As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual
                    'Calculo iSPT
                    Dim PGRsim As Double
                    ' In the first period of a month the base is this run's PGR1 alone; otherwise
                    ' the PGR1 accumulated for the month is added, so the tax is worked out on the
                    ' month to date.
                    If mPERIODO.IsMesInicio Then
                        PGRsim = .Item("PGR1").Total
                    Else
                        PGRsim = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' A captured PGR1 (the first nonzero of Cap1, Cap2 and Cap3) replaces its
                    ' Total. It then becomes the base by dividing by DiasPer and multiplying by
                    ' 30.4166: 5000 over 15 days gives about 10138.87. This replaces the
                    ' month-to-date base from the previous step.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGRsim = (.Item("PGR1").Total / DiasPer) * 30.4166
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            PGRsim = (.Item("PGR1").Total / DiasPer) * 30.4166
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                PGRsim = (.Item("PGR1").Total / DiasPer) * 30.4166
                            End If
                        End If
                    End If

                    Dim TLI As Double       'Tabla limite inferior
                    Dim CF As Double        'Cuota fija
                    Dim PEXC As Double      'Porcentaje excedente

                    ' The table row is chosen by the base. The tax is the fixed fee plus the
                    ' excess over the lower limit times the percentage: a base of 10000, limit
                    ' 7000, fee 500 and 10% give 3000 * 0.10 + 500 = 800.
                    Dim Tabla As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRsim)
                    TLI = Tabla.LimiteInferior
                    CF = Tabla.CuotaFija
                    PEXC = Tabla.Excedente / 100
                    Dim ISPTsim As Double = ((PGRsim - TLI) * PEXC) + CF
                    ' Outside the first period of the month, the IMP1 already accumulated is
                    ' subtracted, so only the difference is withheld now: 800 minus 600 already
                    ' withheld gives 200.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = ISPTsim
                    Else

                        .Item("IMP1").Total = ISPTsim - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    Dim IMP1ISPT As Double = .Item("IMP1").Total

                    ' A zero or negative result leaves both 51 and 51A at 0; this path never
                    ' writes a negative amount to 51A.
                    If IMP1ISPT > 0 Then
                        .Item("51").Total = IMP1ISPT
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' A captured IMP1 overrides IMP1's Total only after 51 has been set, so it does
                ' not change 51 in this method.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            ' TRABAJADOR is declared outside the Try so that the message can include the worker's
            ' Clave.
            MessageBox.Show("d_51_ISR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concepts 32, 32A and 33 into exempt and taxable parts under one combined limit of
    ''' ninety minimum wages per year of service. The limit is granted to 32 first, then 32A, then
    ''' 33. This needs those three totals already computed, and it writes EX32, EX32A and EX33 as
    ''' well as each concept's Exento and Gravado.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AnosTrab As Integer

            Dim TopeIsr As Double

            Dim Indemn20Dias As Double

            Dim TotLiq As Double

            Dim LiqAntig As Double
            Dim LiqPrestacion As Double
            Dim LiqIndemn As Double

            Dim ExLiqAntig As Double
            Dim ExLiqPrestacion As Double
            Dim ExLiqIndemn As Double

            ' Antiguedad is rounded to whole years with Math.Round, which by default rounds halves
            ' to the nearest even number: 2.5 gives 2 and 3.5 gives 4.
            AnosTrab = Math.Round(mTRABAJADOR.Antiguedad, 0)

            TopeIsr = gPARAMS02.SalarioMinimoDf
            ' The limit uses the configured minimum wage directly rather than GetSalarioMinimo_:
            ' 200 with 3 years gives 200 * 90 * 3 = 54000.
            Indemn20Dias = TopeIsr * 90 * AnosTrab

            TotLiq = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            ' LiqAntig holds concept 32, LiqPrestacion holds concept 32A and LiqIndemn holds
            ' concept 33, and the allocation order follows these variables.
            LiqAntig = mCONCEPTOS.Item("32").Total
            LiqPrestacion = mCONCEPTOS.Item("32A").Total
            LiqIndemn = mCONCEPTOS.Item("33").Total

            ExLiqAntig = 0
            ExLiqPrestacion = 0
            ExLiqIndemn = 0

            If TotLiq > 0 Then
                ' When the sum fits under the limit, every part is fully exempt and Gravado is 0
                ' for all three.
                If TotLiq <= Indemn20Dias Then

                    ExLiqAntig = LiqAntig
                    ExLiqPrestacion = LiqPrestacion
                    ExLiqIndemn = LiqIndemn
                Else

                    ' Otherwise each concept takes what is left of the limit. With 40000, 20000
                    ' and 5000 against 54000, concept 32 gets 40000, 32A gets 14000 and 33 gets 0,
                    ' leaving 6000 taxable on 32A and 5000 on 33.
                    If LiqAntig >= Indemn20Dias Then
                        ExLiqAntig = Indemn20Dias
                    Else
                        ExLiqAntig = LiqAntig
                        If LiqPrestacion >= Indemn20Dias - ExLiqAntig Then
                            ExLiqPrestacion = Indemn20Dias - ExLiqAntig
                        Else
                            ExLiqPrestacion = LiqPrestacion
                            If LiqIndemn >= Indemn20Dias - ExLiqAntig - ExLiqPrestacion Then
                                ExLiqIndemn = Indemn20Dias - ExLiqAntig - ExLiqPrestacion
                            Else
                                ExLiqIndemn = LiqIndemn
                            End If

                        End If
                    End If

                End If
            Else
                ' A total of zero or less exempts nothing, and Gravado then equals each concept's
                ' own Total.
                ExLiqAntig = 0
                ExLiqPrestacion = 0
                ExLiqIndemn = 0
            End If

            mCONCEPTOS.Item("EX32").Total = ExLiqAntig
            mCONCEPTOS.Item("EX32A").Total = ExLiqPrestacion
            mCONCEPTOS.Item("EX33").Total = ExLiqIndemn


            'Exento
            mCONCEPTOS.Item("32").Exento = ExLiqAntig
            mCONCEPTOS.Item("32A").Exento = ExLiqPrestacion
            mCONCEPTOS.Item("33").Exento = ExLiqIndemn
            'gravado
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets FINI to PERC minus DEDU only when the pay type, trimmed and upper-cased, is EFECTIVO;
    ''' any other pay type leaves FINI unchanged.
    ''' </summary>
    Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TODA LA PERCEPCION EN EFECTIVO 
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same net amount for the pay types TARJETA or CHEQUE, compared the same way.
    ''' </summary>
    Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the most recent anniversary of the hire day and month that falls strictly before
    ''' today. It uses the current date, not any termination date. A 29 February hire date is moved
    ''' to 28 February in years that are not leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Fecha As Date
        Dim Dia As Integer
        Dim Mes As Integer
        Dim Negativa As Integer
        Dim FechaS As String
        Dim dias As Integer
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        ' Negativa is 1 only for a 29 February hire date when the current year is not a leap year,
        ' which makes the next lines use day 28; otherwise the day is kept.
        Negativa = If(Not (Mes = 2 And Dia = 29) OrElse Date.IsLeapYear(Date.Now.Year), 0, 1)
        If Negativa Then
            FechaS = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString
        Else
            FechaS = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If
        ' The string is day/month/year and is read with that fixed pattern.
        ' The machine culture does not affect the result.
        Fecha = DateTime.ParseExact(FechaS, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' A positive day count means this year's anniversary has already passed. On the
        ' anniversary day itself the count is 0, so the previous year is used.
        dias = DateDiff(DateInterval.Day, Fecha, Date.Now)

        If dias > 0 Then
            Return Fecha
        Else
            ' The 29 February check is repeated for the previous year, since that year's leap
            ' status can differ from the current one.
            If Mes = 2 And Dia = 29 Then    'no es año bisiesto
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    Negativa = 1
                Else
                    Negativa = 0
                End If
            Else
                Negativa = 0
            End If
            If Negativa Then
                FechaS = Dia - 1 & "/" & Mes & "/" & Date.Now.Year - 1
            Else
                FechaS = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If
            Fecha = DateTime.ParseExact(FechaS, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return Fecha
        End If
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. c_EXENTOS_INDEMNIZACION_ must follow 32, 32A and
    ''' 33. Concepts 40 and 41 read 01, 05 and DVIG, so they come after the steps named for those
    ''' concepts. Concepts 44 and 44A read 42. LiqPrestamos is passed only to the shared deduction
    ''' step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me

                ' Day counts come first because later steps, such as concept 40 and the tax
                ' calculation, read DVIG, DIAS and DPEND.
                .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The overridden overtime step is reached through Me, so an override in a further
                ' subclass would run here instead.
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The overridden concept 30 step receives mANUALES so it can subtract the exempt
                ' amount already accumulated this year.
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' This runs only after 32, 32A and 33 are filled, because it splits their combined
                ' Total.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PREMIO_PUNTUALIDAD_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' p_42 comes before 44 and 44A because both of those add concept 42's Total to the
                ' savings balance.
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '2015-04-23 agregado cuenta PGR1
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'AQUI SE AGREGO EL CONCEPTO 70

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' fnAplicaPercepciones runs just before this with "F" as its last argument. PERC
                ' is totalled here, and again near the end after the deduction steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*************************DEDUCCIONES************************************

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' The shared deduction step runs just before this, with LiqPrestamos and "F". Tax
                ' 51 then works from PGR1 as it stands after all the perception steps.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC and DEDU are totalled last, after every deduction step, and only then do
                ' the net and adjustment steps run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Steps that have their own handler report their errors themselves. Only an exception
            ' that escapes a step reaches here, and it skips every step after it.
            MessageBox.Show("CLS_FLAMENCO_fin.ProcesarCalculoFiniquito : " + ex.Message)
        End Try

    End Sub
End Class
