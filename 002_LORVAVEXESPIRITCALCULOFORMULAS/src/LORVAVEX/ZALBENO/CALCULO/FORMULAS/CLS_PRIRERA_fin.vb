' Computes a worker's exit-settlement payroll by filling entries of a shared
' CLS_COLLECTION_CONCEPTOS keyed by concept codes: the p_ methods set perceptions, the d_ methods
' deductions, and the c_ methods day counts, exemptions and totals. Perception methods split each
' amount into Exento and Gravado. They add to running accumulators such as EXEN, PGR1, PGR2 and
' PGR3 with +=, so each should run once per calculation. ProcesarCalculoFiniquito fixes the order:
' day counts, perceptions, indemnity exemptions, aggregates, tax and deductions, provisions, then
' final totals. Later steps read values that earlier steps wrote, such as DVAC, the concept 21
' seed from 20A and the 42 contribution.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.CLS_PERIODO
Imports LORVAVEX.ZALBENO.CALCULO.CLS_TRABAJADORc
Imports LORVAVEX.ZALBENO.CALCULO.CLS_CONCEPTO
Imports LORVAVEX.ZALBENO.FOX
Imports LORVAVEX.ZALBENO.CALCULO.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.CLS_PRIRERA
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Adds settlement formulas on top of CLS_PRIRERA and a driver that runs them, together with other
''' formulas, in a fixed sequence through Me.
''' </summary>
Public Class CLS_PRIRERA_fin
    Inherits CLS_PRIRERA

    Dim OPERACION As String

#Region "Conceptos en VB"
    ''' <summary>
    ''' Computes overtime concepts 10 (double hourly pay), 11 (triple hourly pay), 17 and 18, giving
    ''' each a Total, an Exento and a Gravado and adding the taxable parts to PGR1. The exempt parts
    ''' of 10, 17 and 18 share one cap, used up in that order, and their sum is added to EXEN at the
    ''' end. The method returns no value; its results live only in the concepts collection.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As  _
   CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim SalarioMinimo, TopeExento, HorasProcesadas As Double

                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO

                ' Totals of 10, 11 and EX10 are cleared first, so a branch that does not run
                ' leaves zero behind and the later cap checks on EX10 start from nothing.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Cap1 of concept 10 sets the cap multiplier: below 9, including 0 when Cap2
                ' carries an amount, gives 1, and 9 or more gives 2. With a minimum wage of 250
                ' the cap is then 1250 or 2500.
                HorasProcesadas = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then

                    ' The minimum wage comes from GetSalarioMinimo_ for this worker and period,
                    ' and the exempt cap is five minimum wages times the multiplier.
                    SalarioMinimo = GetSalarioMinimo_(mTrab, mPer)
                    TopeExento = SalarioMinimo * 5 * HorasProcesadas


                    ' Cap1 is hours paid at double the hourly rate, which is the daily wage over
                    ' 8; a zero Cap1 means Cap2 holds a ready amount. Example: a daily wage of 400
                    ' and 4 hours give 400 / 8 * 2 * 4 = 400.
                    If .Item("10").Cap1 <> 0 Then
                        .Item("10").Total = (mTrab.SueldoDiario / 8 * 2 * .Item("10").Cap1)
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' For a worker at or below the minimum wage the whole amount is exempt,
                    ' nothing goes to PGR1 and the cap is not checked.
                    If mTrab.SueldoDiario <= SalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the amount is exempt up to the cap and the
                        ' rest is taxable. Example: a Total of 400 with a cap of 1250 gives 200
                        ' exempt and 200 added to PGR1. A Total of 3000 has a half of 1500, which
                        ' is over 1250, so 1250 is exempt and 1750 is taxable.
                        If .Item("10").Total / 2 <= TopeExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = TopeExento
                            .Item("PGR1").Total += (.Item("10").Total - TopeExento)
                            .Item("10").Exento = TopeExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If


                If .Item("11").Capturado = True Then
                    ' Concept 11 is triple the hourly rate per captured hour and has no exempt
                    ' part, so all of it goes to PGR1.
                    .Item("11").Total = (mTrab.SueldoDiario / 8 * 3 * .Item("11").Cap1)
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Concept 17 follows the rules of 10, but Cap1 is multiplied by the full daily
                ' wage instead of the hourly rate, and its exempt half competes with EX10 for the
                ' same cap.
                If .Item("17").Capturado = True Then
                    SalarioMinimo = GetSalarioMinimo_(mTrab, mPer)
                    TopeExento = SalarioMinimo * 5 * HorasProcesadas

                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = (mTrab.SueldoDiario * 2 * .Item("17").Cap1)
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If mTrab.SueldoDiario <= SalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt room left for 17 is the cap minus what 10 already used.
                        ' Example: a cap of 1250, an EX10 of 1000 and a Total of 800 give 400 +
                        ' 1000 = 1400, which is over the cap, so EX17 is 250 and 550 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= TopeExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else

                            ' On this branch the wage is above the minimum, so EX10 was held to
                            ' the cap and this remainder cannot be negative.
                            .Item("EX17").Total = TopeExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = TopeExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Concept 18 repeats the same rule with the cap reduced by both EX10 and EX17.
                If .Item("18").Capturado = True Then
                    SalarioMinimo = GetSalarioMinimo_(mTrab, mPer)
                    TopeExento = SalarioMinimo * 5 * HorasProcesadas

                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = (mTrab.SueldoDiario * 2 * .Item("18").Cap1)
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTrab.SueldoDiario <= SalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total _
                         <= TopeExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = TopeExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = TopeExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                'CALCULA EL TOTAL DE EXENTOS
                .Item("EXEN").Total += .Item("EX10").Total
                ' These are additions, not assignments, so EXEN also keeps the exempt amounts that
                ' other methods add during the same calculation.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total


            End With
        Catch ex As Exception
            ' An exception is only shown in a message box; the concepts already written keep their
            ' values, and the caller carries on.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes Sunday premium concept 19 and splits it so that up to one minimum wage per Sunday
    ''' is exempt; the excess goes to PGR1 and the exempt part to EXEN. Three inputs are tried in
    ''' order: Cap3 as a direct amount, then Cap2 as a number of Sundays, then Cap1 as a number of
    ''' Sundays subject to exclusion rules.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                Dim DiasLaborados As Double = (.Item("DVIG").Total) - .Item("DAUS").Total
                Dim SalarioMinimo As Double


                ' The formula runs when any capture field is nonzero or the concept is marked
                ' captured; otherwise only the existing EX19 is added to EXEN.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then

                    ' When Cap3 is set, Cap3 is the amount and Cap2 is still the number of Sundays
                    ' that sizes the exempt cap. A zero Cap2 makes the cap zero, so a positive
                    ' amount then goes wholly to PGR1.
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        SalarioMinimo = GetSalarioMinimo_(mTRAB, mPER)
                        ' Example: an amount of 600, two Sundays and a minimum wage of 250 give a
                        ' cap of 500, so 500 is exempt and 100 is taxable.
                        If .Item("19").Total > SalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - SalarioMinimo * .Item("19").Cap2
                            .Item("19").Exento = SalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap2 <> 0 Then
                            ' The amount is the Cap2 Sundays times the daily wage times the
                            ' PrimaDominical factor of gPARAMS02. Example: 2 Sundays, a wage of
                            ' 400 and a factor of 0.25 give 200, which is under a cap of 500, so
                            ' all of it is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                            SalarioMinimo = GetSalarioMinimo_(mTRAB, mPER)
                            If .Item("19").Total > SalarioMinimo * .Item("19").Cap2 Then
                                .Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - SalarioMinimo * .Item("19").Cap2
                                .Item("19").Exento = SalarioMinimo * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then

                                ' InStr tests whether the worker's trimmed code appears anywhere
                                ' in the parameter list string, so a code contained inside a
                                ' longer listed code also matches. Each exclusion leaves through
                                ' Exit Function, which also skips the EXEN addition at the end and
                                ' leaves Total at its earlier value.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRAB.TipoTrabajador.Trim) <> 0 Then
                                    ' No a los trabajadores del tipo TT
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRAB.ClaveDepartamento.Trim) <> 0 Then
                                    ' Por Area
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRAB.ClavePuesto.Trim) <> 0 Then
                                    ' Por Clave de Puesto
                                    Exit Function
                                End If
                                If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                                    ' El Trabajador Descanda en Domingo, por lo tanto no tiene derecho a la Prima Dominical
                                    Exit Function
                                    ' Se va fuera de la Formula
                                End If

                                ' Only the Cap1 path applies the type, department, position and
                                ' rest-day exclusions; the Cap3 and Cap2 paths pay regardless of
                                ' them.
                                .Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                                SalarioMinimo = GetSalarioMinimo_(mTRAB, mPER)
                                If .Item("19").Total > SalarioMinimo * .Item("19").Cap1 Then
                                    .Item("EX19").Total = SalarioMinimo * .Item("19").Cap1
                                    .Item("PGR1").Total += .Item("19").Total - SalarioMinimo * .Item("19").Cap1
                                    .Item("19").Exento = SalarioMinimo * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End If

                'CALCULA EL TOTAL DE EXENTOS
                .Item("EXEN").Total += .Item("EX19").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes proportional vacation pay 20A, stores the vacation days in its Cap1 and copies them
    ''' to DVAC, and seeds concept 21 with those days for the vacation premium. A captured 20A is
    ''' used as given. Otherwise key F09 takes its days from a factor table, and any other key
    ''' accrues days since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCBC.Item("20A").Capturado = True Then

                ' A nonzero Cap1 means days at the daily wage, and a zero Cap1 means Cap2 holds
                ' the amount; either way the amount is fully taxable and goes to PGR1.
                If mCBC.Item("20A").Cap1 <> 0 Then
                    mCBC.Item("20A").Total = mCBC.Item("20A").Cap1 * mTRAB.SueldoDiario
                Else
                    mCBC.Item("20A").Total = mCBC.Item("20A").Cap2
                End If
                mCBC.Item("PGR1").Total += mCBC.Item("20A").Total
                mCBC.Item("20A").Exento = 0
                mCBC.Item("20A").Gravado = mCBC.Item("20A").Total - mCBC.Item("20A").Exento

            Else

                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim DiasVacPorLey, DiasVacPorAño, DiasProporta As Double
                    Dim MontoVaca, MontoPVC, MontoTotalVaca As Double
                    Dim DiasACobrar As Integer
                    Dim UltimoAniversario As Date

                    DiasVacPorLey = 0
                    ' fnUltimoAniversario gives an anniversary of the hire date. If the exit date
                    ' falls before it, the previous year's anniversary is used, so the accrual
                    ' period never starts after the exit.
                    UltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < UltimoAniversario Then
                        UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                    End If
                    ' DateDiff counts whole days, and the + 1 makes both ends inclusive, so an
                    ' anniversary and an exit on the same day give 1 day.
                    DiasACobrar = DateDiff(DateInterval.Day, UltimoAniversario, mFINIQUITO.FechaBaja) + 1

                    ' The yearly vacation entitlement is spread per calendar day. Example: 12 days
                    ' a year and 73 days since the anniversary give 12 / 365 * 73 = 2.4 days, and
                    ' at a daily wage of 400 an amount of 960.
                    DiasVacPorAño = mTRAB.PrestacionVacaciones / 365
                    DiasProporta = DiasVacPorLey
                    DiasProporta += (DiasVacPorAño * DiasACobrar)
                    MontoTotalVaca = (DiasProporta * mTRAB.SueldoDiario)

                    MontoVaca = (MontoTotalVaca + mCBC.Item("20A").Total)
                    MontoPVC = MontoVaca * _
                        (mTRAB.PrestacionPrimaVacacional / 100)

                    ' Cap1 now holds fractional computed days rather than a captured value, and
                    ' these days are what DVAC and concept 21 receive below.
                    mCBC.Item("20A").Cap1 = DiasProporta
                    mCBC.Item("20A").Total = MontoTotalVaca
                    mCBC.Item("PGR1").Total += MontoTotalVaca
                    mCBC.Item("20A").Exento = 0
                    mCBC.Item("20A").Gravado = mCBC.Item("20A").Total - mCBC.Item("20A").Exento


                    ' Se pone al 21 dias capturado cero, por que tiene que calcularlo
                    ' el la 21 (Prima Vacacional Proporcional)
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' The years of service used for the factor lookup are the inclusive days
                        ' integer-divided by 365, with a floor of 1. Example: 800 days give 2, and
                        ' 200 days give 0, which becomes 1.
                        Dim DiasDeVacaciones As Integer = DateDiff(DateInterval.Day, _
                           mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasDeVacaciones = DiasDeVacaciones \ 365
                        DiasDeVacaciones = Decimal.Truncate(DiasDeVacaciones)
                        DiasDeVacaciones = IIf(DiasDeVacaciones <= 0, 1, DiasDeVacaciones)

                        Dim dtFACTORES As DataTable
                        Dim drFACTORES As DataRow

                        Dim DiasVacaDif As Double = 0

                        ' FactoresDiferentes is asked for the company's SAE/SA factors at that
                        ' number of years. Only the first row is read, and a DBNull VACACIONES_DIF
                        ' counts as 0 days.
                        dtFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasDeVacaciones)
                        If Not dtFACTORES Is Nothing Then
                            ' A returned table with no rows makes Rows(0) throw; the handler below
                            ' reports it, and DVAC and concept 21 are left unchanged.
                            drFACTORES = dtFACTORES.Rows(0)
                            DiasVacaDif = IIf(Not IsDBNull(drFACTORES("VACACIONES_DIF")), drFACTORES("VACACIONES_DIF"), 0)
                        End If

                        mCBC.Item("20A").Cap1 = DiasVacaDif
                        mCBC.Item("20A").Total = DiasVacaDif * mTRAB.SueldoDiario
                        mCBC.Item("20A").Exento = 0
                        mCBC.Item("20A").Gravado = mCBC.Item("20A").Total - mCBC.Item("20A").Exento

                    End If

                End If

            End If

            ' DVAC receives the vacation days whichever branch ran; the voucher complement and the
            ' tax projection later add DVAC into their day counts.
            mCONCEPTOS.Item("DVAC").Total = mCBC.Item("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3, no Cap1 and is not captured, so a
            ' premium the user entered is never overwritten. Marking it captured sends
            ' p_21_PRIMA_VACACIONAL_FIN_ down its captured path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                    mCONCEPTOS.Item("21").Cap1 = mCBC.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses how vacation premium 21 is computed. When 21 is captured or has a Cap3, Cap2 is set
    ''' from the worker's f_pvaca and the captured routine runs; otherwise the proportional routine
    ''' runs. Because p_20A_VacacionesProporcion normally marks 21 as captured with the vacation
    ''' days, it must run first for the captured path to use those days.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mConsNNT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If mCBC.Item("21").Capturado = True Or mCBC.Item("21").Cap3 <> 0 Then
                mCBC.Item("21").Cap2 = mTRAB.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCBC, mConsNNT)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCBC, mConsNNT)
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes aguinaldo concept 30 and splits it against a yearly exempt cap of thirty minimum
    ''' wages, less what EX30 already exempted this year; the taxable part goes to PGR2. The amount
    ''' is either captured, taken from a factor table for key F09, or accrued from 1 January of the
    ''' exit year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCBC.Item("30").Capturado = True Then
                ' Here Cap1 and Cap2 are both amounts, with Cap1 taking precedence; when both are
                ' zero the Total is 0.
                If mCBC.Item("30").Cap1 <> 0 Then
                    mCBC.Item("30").Total = mCBC.Item("30").Cap1
                Else
                    If mCBC.Item("30").Cap2 <> 0 Then
                        mCBC.Item("30").Total = mCBC.Item("30").Cap2
                    Else
                        mCBC.Item("30").Total = 0
                    End If
                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim Ausentimos() As DataRow
                    Dim FechaAusentimos As String
                    Dim DiasAusen As Integer
                    Dim DiasDeAguinaldo As Integer
                    Dim dtAUS As DataTable
                    ' Day and month are both 01, so this string reads as January 1 whatever the
                    ' date order of the culture. The year is that of the exit date.
                    Dim FechaInicioAguinaldo As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    Dim DiasAguinaldo As Double

                    ' A worker hired during the exit year accrues from the hire date instead of
                    ' from 1 January.
                    If mFINIQUITO.FechaIngreso >= FechaInicioAguinaldo Then
                        FechaInicioAguinaldo = mFINIQUITO.FechaIngreso
                    End If

                    ' Absence rows of types F, P, X and S between the start and the exit date are
                    ' counted, each row as one day; with no absence table the count stays 0.
                    dtAUS = mTRAB.GetAusentismos()
                    If Not dtAUS Is Nothing Then

                        FechaAusentimos = "(fecha_ausentismo>=#" & Format(FechaInicioAguinaldo, "MM/dd/yyyy") _
                                          & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") _
                                          & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                        Ausentimos = dtAUS.Select(FechaAusentimos)
                        DiasAusen = Ausentimos.Length
                    End If

                    ' The accrued days are the days from start to exit, minus absences, plus 1 to
                    ' include both ends; an exit before the start gives 0. Example: 1 January to
                    ' 31 March is 89 + 1 = 90 days when there are no absences.
                    DiasDeAguinaldo = DateDiff(DateInterval.Day, FechaInicioAguinaldo, mFINIQUITO.FechaBaja)

                    DiasDeAguinaldo = DiasDeAguinaldo - DiasAusen

                    If mFINIQUITO.FechaBaja >= FechaInicioAguinaldo Then
                        DiasDeAguinaldo = DiasDeAguinaldo + 1
                    Else
                        DiasDeAguinaldo = 0
                    End If

                    Dim Monto As Double
                    Dim DiasDeAguionaldoCobrados As Integer
                    Dim Aguinaldo, TotalAguinaldo As Double


                    ' Aguinaldo days accrue per calendar day. Example: 15 days a year over 90 days
                    ' give 15 / 365 * 90, about 3.70 days, which is about 1479.45 at a daily wage
                    ' of 400; Cap1 keeps the days.
                    Aguinaldo = mTRAB.PrestacionAguinaldo / 365
                    DiasDeAguionaldoCobrados = DiasDeAguinaldo
                    Monto = Aguinaldo * DiasDeAguionaldoCobrados
                    TotalAguinaldo = Monto * mTRAB.SueldoDiario
                    mCBC.Item("30").Cap1 = (Aguinaldo * DiasDeAguionaldoCobrados)
                    mCBC.Item("30").Total = TotalAguinaldo

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Completed years, computed as inclusive days integer-divided by 365 with
                        ' a floor of 1, select the FactoresDiferentes row. AGUINALDO_DIF lands in
                        ' an Integer, so a fractional factor becomes whole days, and DBNull gives
                        ' 0.
                        Dim DiasDeAguinaldo As Integer = DateDiff(DateInterval.Day, _
                           mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasDeAguinaldo = DiasDeAguinaldo \ 365
                        DiasDeAguinaldo = Decimal.Truncate(DiasDeAguinaldo)
                        DiasDeAguinaldo = IIf(DiasDeAguinaldo <= 0, 1, DiasDeAguinaldo)

                        Dim dtFACTORES As DataTable
                        Dim drFACTORES As DataRow

                        Dim DiasAguiDif As Integer = 0

                        dtFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasDeAguinaldo)
                        If Not dtFACTORES Is Nothing Then
                            drFACTORES = dtFACTORES.Rows(0)
                            DiasAguiDif = IIf(Not IsDBNull(drFACTORES("AGUINALDO_DIF")), drFACTORES("AGUINALDO_DIF"), 0)
                        End If

                        mCBC.Item("30").Cap1 = DiasAguiDif
                        mCBC.Item("30").Total = DiasAguiDif * mTRAB.SueldoDiario


                    End If
                End If

            End If

            Dim TopeExento As Double

            ' The yearly exempt cap is thirty minimum wages minus the year's accumulated EX30,
            ' never below zero. Example: a minimum wage of 250 gives 7500, and with 2000 already
            ' exempt 5500 remains, so an aguinaldo of 6000 has 5500 exempt and 500 added to PGR2.
            TopeExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            TopeExento = TopeExento - mANUALES.Item("EX30").AcumuladoAnual

            TopeExento = IIf(TopeExento < 0, 0, TopeExento)

            If mCBC.Item("30").Total > TopeExento Then

                mCBC.Item("EX30").Total = TopeExento
                ' The taxable excess here goes to PGR2, not PGR1.
                mCBC.Item("PGR2").Total += (mCBC.Item("30").Total - mCBC.Item("EX30").Total)
                mCBC.Item("30").Exento = TopeExento
                mCBC.Item("30").Gravado = mCBC.Item("30").Total - mCBC.Item("30").Exento
            Else
                ' Within the cap the whole amount is exempt, and the PGR2 addition is zero.
                mCBC.Item("EX30").Total = mCBC.Item("30").Total
                mCBC.Item("PGR2").Total += (mCBC.Item("30").Total - mCBC.Item("EX30").Total)
                mCBC.Item("30").Exento = mCBC.Item("30").Total
                mCBC.Item("30").Gravado = mCBC.Item("30").Total - mCBC.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity concept 32 as a Total and a day count in Cap1; its exempt and taxable
    ''' parts are set later by c_EXENTOS_INDEMNIZACION_. Key F05 ignores the captured flag and
    ''' prices days with Cap3 instead of the daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try


            With mCONCEPTOS.Item("32")

                ' A captured 32 outside F05 takes the first nonzero of three fields: Cap1 as days
                ' at the daily wage, Cap2 as an amount, or Cap3 as an amount. When all are zero
                ' the Total is 0.
                If .Capturado = True And Not mFINIQUITO.ClaveFiniquito = "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else

                    If Not mFINIQUITO.ClaveFiniquito = "F05" Then

                        ' The settlement's fields are tried in order: AntiguedadMonto as an amount
                        ' with days derived back from it, IndemnizacionMeses as 30-day months,
                        ' IndeminizacionDias, and AntiguedadDias. Example: 3 months at a wage of
                        ' 400 give a Cap1 of 90 and a Total of 36000. When all are zero, Cap1 and
                        ' Total keep their earlier values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else

                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                            Else

                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                                Else

                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If

                    Else

                        ' Key F05 uses the same order, but each day count is priced with Cap3, so
                        ' Cap3 must already hold the daily rate.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else

                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                            Else

                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                                Else

                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 32A, adds its whole Total to PGR3 and marks it fully taxable;
    ''' c_EXENTOS_INDEMNIZACION_ later replaces that split. The formula runs for key F03 and again
    ''' for workers with 15 or more years of Antiguedad, and the second run overwrites the first
    ''' with the same result.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try


            Dim CBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo, DiasProporcional As Double

            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("32A").Capturado = True Then

                ' Here captured Cap1 and Cap2 are amounts, Cap1 first; when both are zero the
                ' Total is 0.
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                Else
                    If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                End If

            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Years come from AntiguedadDias: a fraction of 0.49 or more rounds up to the
                    ' next whole year, and a smaller fraction is kept. Example: 1000 days are 2.74
                    ' years and become 3, while 900 days are about 2.47 years and stay 2.47.
                    DiasProporcional = mFINIQUITO.AntiguedadDias
                    DiasProporcional = DiasProporcional / 365

                    If (DiasProporcional - Decimal.Truncate(DiasProporcional)) >= 0.49 Then
                        DiasProporcional = Decimal.Add(Decimal.Truncate(DiasProporcional), Decimal.One)
                    Else
                        DiasProporcional = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 is the rounded years times the worker's Antiguedad expressed in days,
                    ' and Total is Cap1 at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = (DiasProporcional * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

                If mTRABAJADOR.Antiguedad >= 15 Then

                    DiasProporcional = mFINIQUITO.AntiguedadDias
                    DiasProporcional = DiasProporcional / 365

                    If (DiasProporcional - Decimal.Truncate(DiasProporcional)) >= 0.49 Then
                        DiasProporcional = Decimal.Add(Decimal.Truncate(DiasProporcional), Decimal.One)
                    Else
                        DiasProporcional = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = (DiasProporcional * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

            End If

            ' PGR3 is added to in every branch, including captured and zero totals, so a 32A that
            ' no branch set still contributes whatever Total it held.
            CBC.Item("PGR3").Total += CBC.Item("32A").Total

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try



    End Function

    ''' <summary>
    ''' Concept 32B is taken only from captured values, Cap1 and then Cap2 as amounts, and is added
    ''' whole to PGR2 as fully taxable. When it is not captured, the Total already in the collection
    ''' is what gets added.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim cbc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                Else
                    If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
            End If

            cbc.Item("PGR2").Total += cbc.Item("32B").Total

            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - _
                                             mCONCEPTOS.Item("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with the daily wage capped at twice the zone minimum wage.
    ''' When not captured, it is computed for key F03 and again for workers with 15 or more years,
    ''' the second block overwriting the first. Its exempt part is set later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SalarioMinimo, Antig As Double

            SalarioMinimo = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado = True Then

                ' A captured Cap1 is days at the capped wage. Example: a minimum of 250 caps a
                ' wage of 700 at 500, so 10 days give 5000.
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)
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

                If mFINIQUITO.ClaveFiniquito = "F03" Then 'Separación Justificada.

                    ' Settlement years round up at a fraction of 0.49 or more and are otherwise
                    ' truncated, unlike 32A, which keeps the fraction. Example: 7.6 becomes 8, and
                    ' 7.3 becomes 7.
                    Antig = mFINIQUITO.Antiguedad
                    If (Antig - Decimal.Truncate(Antig)) >= 0.49 Then
                        Antig = Decimal.Add(Decimal.Truncate(Antig), Decimal.One)
                    Else
                        Antig = Decimal.Truncate(Antig)
                    End If

                    ' Total is the capped wage times PrimaAntiguedad days per year times years,
                    ' and Cap1 records the days per year. Example: a wage capped at 500, 12 days
                    ' and 8 years give 48000.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If
                End If

                ' The 15-year check uses the worker's Antiguedad, while the rounded years come
                ' from the settlement's Antiguedad.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Antig = mFINIQUITO.Antiguedad
                    If (Antig - Decimal.Truncate(Antig)) >= 0.49 Then
                        Antig = Decimal.Add(Decimal.Truncate(Antig), Decimal.One)
                    Else
                        Antig = Decimal.Truncate(Antig)
                    End If

                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If
                End If

                'El concepto de Prima de antiguedad solo se paga
                'a los trabajadores que les tocaba el programa de carrera (poner cap1) y despues
                'a todos los trabajadores que tengan mas de 15 años de antiguedad, siempre y cuando
                'el calculo de prima de antiguedad se calcule con el salario minimo o maximo

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 40B, a captured Cap1 is the amount; otherwise the Total already present is used,
    ''' which p_41C_PREMIO_ASISTENCIA_CC_FIN_ may have set. Whatever the Total is, it is added to
    ''' PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim cbc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            If mCONCEPTOS.Item("40B").Capturado = True Then
                mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
            End If
            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
            mCONCEPTOS.Item("40B").Exento = 0
            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A prefers Cap2 over Cap1 as the amount and mirrors it into 53E. Its Total is then
    ''' added to PGR1 as fully taxable, whether it was captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cbc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS.Item("41A").Capturado = True Then
                If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                Else
                    mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                End If
                mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
            End If
            mCONCEPTOS.Item("PGR1").Total += cbc.Item("41A").Total
            mCONCEPTOS.Item("41A").Exento = 0
            mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C is Cap1 days at the daily wage. When captured, its Total is also written into
    ''' 40B with no exempt part, and 41C itself is added to PGR1 as fully taxable. 40B is not added
    ''' to PGR1 here; p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds whatever 40B holds.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim cbc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            If mCONCEPTOS.Item("41C").Capturado = True Then
                mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * mTRAB.SueldoDiario
                mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

            End If
            mCONCEPTOS.Item("PGR1").Total += cbc.Item("41C").Total
            mCONCEPTOS.Item("41C").Exento = 0
            mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 44 as wholly exempt and sets EX44 to its exempt amount. The uncaptured value
    ''' is the saldo 54 balance plus this period's concept 42. EX44 is assigned here but only added
    ''' to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS.Item("44")

                If .Capturado = True Then

                    ' The captured value is the first nonzero of Cap1, Cap2 and Cap3, used as an
                    ' amount.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else

                    ' Example: a balance of 5000 and a period amount of 250 give 5250, all exempt.
                    ' Without saldo 54, the 42 amount is added to whatever Total and Exento
                    ' already held.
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
    ''' Concept 44A follows the same rules using saldo 54A, but it adds its exempt amount to EX44
    ''' instead of assigning it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If Not mSALDOS.Item("54A") Is Nothing Then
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

    ''' <summary>
    ''' Computes voucher concept 45 and, unless Cap2 is set, an exempt and taxable split reported
    ''' under EX49 and concept 49, with the taxable part going to PGR1. The limit is one zone
    ''' minimum wage per day worked, shared with what was already paid this month.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim A As Double
            Dim ACUMULADOMENSUAL As Double
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasLaborados As Integer
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            ACUMULADOMENSUAL = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            ACUMULADOMENSUAL += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

            ' The day count favours DNOM: DNOM is used whenever it is nonzero, and DVIG only when
            ' DNOM is zero; both zero give 0. SEPD and DPEND are then added.
            If mCBC.Item("DVIG").Total <> 0 And mCBC.Item("DNOM").Total = 0 Then
                DiasLaborados = mCBC.Item("DVIG").Total
            End If
            If mCBC.Item("DVIG").Total = 0 And mCBC.Item("DNOM").Total <> 0 Then
                DiasLaborados = mCBC.Item("DNOM").Total
            End If
            If mCBC.Item("DVIG").Total <> 0 And mCBC.Item("DNOM").Total <> 0 Then
                DiasLaborados = mCBC.Item("DNOM").Total
            End If

            DiasLaborados = DiasLaborados + mCBC.Item("SEPD").Total + mCBC.Item("DPEND").Total

            Dim SalarioMinimoZona, VMayor, TopeExento As Double
            Dim DiasTop, VRecibido As Double
            Dim importe, Factor As Double

            VRecibido = 0
            SalarioMinimoZona = gPARAMS02.SalarioMinimoZona

            ' Multiplying by 30 and dividing by 30 cancel out, leaving minimum wage times days.
            ' Example: 250 and 20 days give a limit of 5000.
            VMayor = SalarioMinimoZona * 30
            VMayor = (VMayor / 30) * DiasLaborados

            mCBC.Item("45").Total = VRecibido

            If mCBC.Item("45").Capturado = True Then
                VRecibido = mCBC.Item("45").Cap1
            Else
                ' Uncaptured vouchers are the daily wage times days times a factor chosen by the
                ' first letter of TipoTrabajador: S uses ValesDespensaSp, and any other letter
                ' uses ValesDespensaCp.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Factor = gPARAMS02.ValesDespensaSp
                Else
                    Factor = gPARAMS02.ValesDespensaCp
                End If
                VRecibido = mTRAB.SueldoDiario * DiasLaborados * Factor
            End If

            ' The 45 Total keeps the amount as it was before the cap and the rounding below.
            mCBC.Item("45").Total = VRecibido

            ' A nonzero Cap2, or a zero amount, skips the split entirely, so EX49, EXEN and PGR1
            ' are left unchanged.
            If VRecibido <> 0 And mCBC.Item("45").Cap2 = 0 Then

                If VMayor > 0 Then

                    If VRecibido + mANU.Item("45").AcumuladoMensual > VMayor Then
                        VRecibido = VMayor
                    End If

                End If

                ' This rounds up only when the fraction is strictly above .5: 10.5 stays 10, and
                ' 10.6 becomes 11.
                If VRecibido - Decimal.Truncate(VRecibido) > 0.5 Then
                    VRecibido = Decimal.Add(Decimal.Truncate(VRecibido), Decimal.One)
                Else
                    VRecibido = Decimal.Truncate(VRecibido)
                End If

                ' The amount is exempt only while it plus the month's accumulation stays within
                ' the limit, otherwise what remains of the limit. Example: 800 with 500 already
                ' paid is 1300 against 1500, so all 800 is exempt.
                importe = IIf(mCBC.Item("45").Total + mANU.Item("45").AcumuladoMensual _
                  <= VMayor, mCBC.Item("45").Total, Math.Max(VMayor - mANU.Item("45").AcumuladoMensual, 0))
                ' The exempt part goes to EXEN and the rest of the 45 Total to PGR1; the Gravado
                ' of 49 is then taken from 49's own Total.
                mCBC.Item("EX49").Total = importe
                mCBC.Item("EXEN").Total += mCBC.Item("EX49").Total
                mCBC.Item("PGR1").Total += (mCBC.Item("45").Total - mCBC.Item("EX49").Total)
                mCBC.Item("49").Exento = importe
                mCBC.Item("49").Gravado = mCBC.Item("49").Total - mCBC.Item("49").Exento

            End If

        Catch ex As Exception

            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes voucher complement 45A, which is fully taxable and added to PGR1. It is zero unless
    ''' captured: Cap2 is a direct amount, and otherwise Cap1 is a monthly amount prorated over the
    ''' days worked and capped at thirty minimum wages.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim DiasLaborados As Double
            Dim DiasLaboradosANUALES As Double
            Dim TotalDiasLaborados As Double
            Dim Dias As Double
            Dim SalarioMinimo As Double
            Dim VALIMENTICIO_MENSUAL As Double

            ' Starting from zero means an uncaptured complement adds nothing to PGR1.
            mCBC.Item("45A").Total = 0
            mTRAB.LoadKardexBasico()

            Dias = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' Days worked are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, so the vacation days
            ' written by p_20A_VacacionesProporcion count toward the proration.
            DiasLaborados = mCBC.Item("DVIG").Total + mCBC.Item("DVAC").Total + mCBC.Item("SEPD").Total + mCBC.Item("DPEND").Total
            DiasLaborados = DiasLaborados - mCBC.Item("DAUS").Total
            DiasLaborados = DiasLaborados + mCBC.Item("DIASO").Total 'permiso solidario

            DiasLaboradosANUALES = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual _
              + mANU.Item("DPEND").AcumuladoMensual
            DiasLaboradosANUALES = DiasLaboradosANUALES - mANU.Item("DAUS").AcumuladoMensual
            DiasLaboradosANUALES = DiasLaboradosANUALES + mANU.Item("DIASO").AcumuladoMensual 'permiso solidario

            TotalDiasLaborados = DiasLaborados + DiasLaboradosANUALES

            SalarioMinimo = GetSalarioMinimo_(mTRAB, mPER)
            VALIMENTICIO_MENSUAL = SalarioMinimo * 30
            ' Math.Round with no mode rounds halves to even, so 7500.5 becomes 7500.
            VALIMENTICIO_MENSUAL = Math.Round(VALIMENTICIO_MENSUAL, 0)

            If mCBC.Item("45A").Capturado = True Then

                If mCBC.Item("45A").Cap2 <> 0 Then
                    mCBC.Item("45A").Total = mCBC.Item("45A").Cap2
                Else
                    'el dato llega en mes
                    mCBC.Item("45A").Total = ((mCBC.Item("45A").Cap1 / 30) * (DiasLaborados))
                    ' Example: a monthly 3000 over 20 days gives 2000, which is under a cap of
                    ' 7500 at a minimum wage of 250. A Cap2 amount is never capped.
                    If mCBC.Item("45A").Total > VALIMENTICIO_MENSUAL Then
                        mCBC.Item("45A").Total = VALIMENTICIO_MENSUAL
                    End If
                End If

            Else

            End If

            mCBC.Item("PGR1").Total += mCBC.Item("45A").Total
            mCBC.Item("45A").Exento = 0
            mCBC.Item("45A").Gravado = mCBC.Item("45A").Total - mCBC.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes the first nonzero captured field as an amount, and otherwise the saldo 64
    ''' balance. No exempt, taxable or PGR figure is touched here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")
                Dim CBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    ' Without saldo 64, an uncaptured 49Y keeps its earlier Total.
                    If Not mSALDOS.Item(("64")) Is Nothing Then
                        .Total = mSALDOS.Item(("64")).Saldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z is set only from captured fields, taking the first nonzero of Cap1 to Cap3; when
    ''' uncaptured, its Total is left as found.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                Dim CBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the month's income tax as concept 51, or a negative balance as 51A, from monthly
    ''' taxable income. Tax and credit are each computed for the whole month and reduced by what was
    ''' already withheld or credited this month, and the net decides which concept is set. A
    ''' captured 51 or 51A overrides the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim CBC As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERCE, Cuota, ISPTGravado, ISPT1, FacDias, EmpPagaISPT As Double
            Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidios As CLS_TABLAS_IMPUESTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim DiasQuinRest As Integer
            Dim LimiteInferior, TasaExce As Double
            Dim ImpuestoMarzinal, Subsidio, CreMensual, SubsidioPagoMes, TasaCreditoSalMensual As Double

            DiasQuinRest = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
            ' FacDias adds DVIG, DVAC, SEPD and DPEND and is used to prorate a negative net below.
            FacDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

            If DiasQuinRest <= 0 Then DiasQuinRest = 1

            ' A captured PGR1 replaces both this calculation's taxable income and the monthly
            ' accumulation; otherwise the month's accumulated PGR1 is added to this calculation's.
            If mCONCEPTOS.Item("PGR1").Capturado = True Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                PERCE = mCONCEPTOS.Item("PGR1").Total
            Else
                PERCE = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
            End If


            ' Tariff rows are picked by the taxable base. CRED uses the CuotaFija of the row from
            ' GetTablaImpuestos115, which is the last assignment.
            TablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCE)
            TablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCE)
            TablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCE)

            If mCONCEPTOS.Item("IMP1").Capturado = True Then
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
            Else
                LimiteInferior = TablaImpuestos.LimiteInferior
                Cuota = TablaImpuestos.CuotaFija
                TasaExce = TablaImpuestos.Excedente / 100
                ' Tax is (base - LimiteInferior) times Excedente percent plus CuotaFija, minus the
                ' IMP1 already withheld this month. Example: a base of 10000, a lower limit of
                ' 8000, 20% and a cuota of 700 give 1100, and with 300 already withheld IMP1 is
                ' 800.
                ISPTGravado = (PERCE - LimiteInferior) * TasaExce + Cuota
                ISPT1 = ISPTGravado - mANUALES.Item("IMP1").AcumuladoMensual
                mCONCEPTOS.Item("IMP1").Total = ISPT1
            End If

            If mCONCEPTOS.Item("CRED").Capturado = True Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
            Else
                CreMensual = TablaSubsidios.CuotaFija

                mCONCEPTOS.Item("CRED").Total = CreMensual - mANUALES.Item("CRED").AcumuladoMensual
            End If


            ' A positive net is withheld as 51. A negative net becomes 51A, scaled by FacDias over
            ' 30 and kept negative: -300 with 15 days gives -150.
            EmpPagaISPT = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

            If EmpPagaISPT > 0 Then
                mCONCEPTOS.Item("51").Total = EmpPagaISPT
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                EmpPagaISPT = EmpPagaISPT / 30 * FacDias
                mCONCEPTOS.Item("51A").Total = EmpPagaISPT
            End If

            If mCONCEPTOS.Item("51").Capturado = True Then
                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                mCONCEPTOS.Item("51A").Total = 0
            End If
            ' 51A is checked last, so when both are captured 51A wins and 51 is zeroed.
            If mCONCEPTOS.Item("51A").Capturado = True Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                mCONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, and otherwise mirrors the 45 Total, with a negative 45
    ''' giving 0; p_45_ValesDespensa_FIN must therefore run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("53").Capturado = True Then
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
    ''' Computes 54B. When captured, it is the first nonzero of Cap1 to Cap3. Otherwise it is saldo
    ''' 54, plus twice this period's 42, minus the 54B already paid this year, plus saldo 54A when
    ''' present. Example: 5000 + 2 * 250 - 0 + 5000 = 10500. Without saldo 54 nothing is computed,
    ''' even when saldo 54A exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim Imp As Double

            Imp = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else

                    If Not mSALDOS.Item(("54")) Is Nothing Then
                        .Total = mSALDOS.Item(("54")).Saldo + (CBC.Item("42").Total * 2) - Imp
                        If Not mSALDOS.Item(("54A")) Is Nothing Then
                            .Total += mSALDOS.Item(("54A")).Saldo
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 58 starts at zero and is set from a captured Cap1. When not captured and DVIG is
    ''' nonzero, it is either a fixed amount or 3% of the daily wage per day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim SalarioMinimo, Dias, Dias2 As Double
            Dim A As Double
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            SalarioMinimo = gPARAMS02.SalarioMinimoZona

            mCONCEPTOS.Item("58").Total = 0

            If mCONCEPTOS.Item("58").Capturado = True Then

                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

            Else

                If mCONCEPTOS.Item("DVIG").Total <> 0 Then

                    ' The outer Or separates two cases for the fixed amount. One covers category S
                    ' workers when CuotaSindicalMonto is nonzero and the company is not one of
                    ' those listed. The other covers any worker of company 005 outside branch 005,
                    ' whatever the category.
                    If (mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And _
                         mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And _
                         mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012" And _
                         mTRAB.ClaveCompania.Trim <> "009")) Or _
                       (mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005") Then

                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf (mTRAB.CategoriaFactor.Trim = "S") Then

                        ' Otherwise category S pays 3% of the daily wage for each day of DVIG +
                        ' DPEND - DAUS. Example: a wage of 400 and 14 days give 400 * 0.03 * 14 =
                        ' 168. Other categories pay 0.
                        A = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - _
                         mCONCEPTOS.Item("DAUS").Total

                        mCONCEPTOS.Item("58").Total = mTRAB.SueldoDiario * 0.03 * A

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 and 012, to category S, and to workers with at
    ''' least one DNOM day. It is either a captured Cap1 or the amount needed to bring this month's
    ''' accumulation up to 69. Example: 40 already taken gives 29, and at 69 or more the Total is
    ''' left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CBC, mCONCEPFIN, mCONCEPINI As CLS_COLLECTION_CONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPFIN = mCONCEPTOS
            mCONCEPINI = mANUALES


            If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then

                If mTRAB.CategoriaFactor.Trim = "S" And mCONCEPFIN.Item("DNOM").Total >= 1 Then

                    If mCONCEPFIN.Item("58A").Capturado = True Then
                        mCONCEPFIN.Item("58A").Total = mCONCEPFIN.Item("58A").Cap1
                    Else
                        If mCONCEPINI.Item("58A").AcumuladoMensual < 69 Then
                            mCONCEPFIN.Item("58A").Total = 69 - mCONCEPINI.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58B follows the rules of 58A with a monthly ceiling of 5: 3 already taken gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim CBC, mCONCEPFIN, mCONCEPINI As CLS_COLLECTION_CONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPFIN = mCONCEPTOS
            mCONCEPINI = mANUALES


            If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then

                If mTRAB.CategoriaFactor.Trim = "S" And mCONCEPFIN.Item("DNOM").Total >= 1 Then

                    If mCONCEPFIN.Item("58B").Capturado = True Then
                        mCONCEPFIN.Item("58B").Total = mCONCEPFIN.Item("58B").Cap1
                    Else
                        If mCONCEPINI.Item("58B").AcumuladoMensual < 5 Then
                            mCONCEPFIN.Item("58B").Total = 5 - mCONCEPINI.Item("58B").AcumuladoMensual
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 66 is charged only when concept 56 has a nonzero Total, so d_56_CreditoInfonavit
    ''' must have run; otherwise it is 0. When not captured, it tops up the bimester to
    ''' PolizaSeguroInfonavit. Example: a policy of 15 with 10 already taken this bimester gives 5,
    ''' and at or above the policy it is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim I, InfAD, A As Double
            Dim RESTO, B, Fact, InfActual As Double
            Dim cbcACTUAL, cbc2, CBC As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            CBC = mCONCEPTOS
            cbc2 = mANUALES

            If Not CBC.Item("56").Total = 0 Then

                If mCONCEPTOS.Item("66").Capturado = True Then

                    ' Captured fields are tried in the order Cap1, Cap2, Cap3; when all are zero,
                    ' the last branch assigns Cap1, which is zero.
                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                    Else
                        If mCONCEPTOS.Item("66").Cap2 <> 0 Then
                            mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                        Else
                            If mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
                        End If
                    End If

                Else

                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If

                End If

            Else
                mCONCEPTOS.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; when uncaptured, its Total stays as found.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Saldo As Double
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS.Item("99").Capturado = True Then
                mCBC.Item("99").Total = mCBC.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' FINIQUITO
        Try

            Dim Ausentimos() As DataRow
            Dim FechaAusentimos As String
            Dim TipoCorteAusentismos As String
            Dim A, DiasAusDeNomina, DiasTrabNomina, DiasAusen As Integer
            Dim dtAUS As DataTable
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim FechaCorteFinal As Date
            Dim FechaCorteInicial As Date
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim CreditosMonto As Double
            Dim bEmplPagaCreditos As Boolean

            A = 0
            DiasAusDeNomina = 0
            DiasAusen = 0
            If mCBC.Item("DINCAP").Capturado = True Then

                mCBC.Item("DINCAP").Total = mCBC.Item("DINCAP").Cap1

            Else
                ' A TipoCorteIncapacidades of A uses the period's cut dates; any other value uses
                ' the period's own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInicial = mPER.FechaCorteInicial
                    FechaCorteFinal = mPER.FechaCorteFinal
                Else
                    FechaCorteInicial = mPER.FechaInicial
                    FechaCorteFinal = mPER.FechaFinal
                End If

                ' 201205030
                If mTRAB.FechaUltimoMov >= FechaCorteInicial And mTRAB.FechaUltimoMov <= FechaCorteFinal Then
                    ' A last movement inside the window moves the start of the window to it, so
                    ' days before that movement are not counted.
                    FechaCorteInicial = mTRAB.FechaUltimoMov
                End If

                ' With no absence table, DINCAP becomes 0.
                dtAUS = mTRAB.GetAusentismos()
                If Not dtAUS Is Nothing Then

                    FechaAusentimos = "(fecha_ausentismo>=#" & Format(FechaCorteInicial, "MM/dd/yyyy") _
                                      & "#) AND (fecha_ausentismo<=#" & Format(FechaCorteFinal, "MM/dd/yyyy") _
                                      & "#) AND (tipo_ausentismo IN ('I'))"

                    Ausentimos = dtAUS.Select(FechaAusentimos)
                    DiasAusen = Ausentimos.Length

                End If

                mCBC.Item("DINCAP").Total = DiasAusen

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts DIASF from the rows of the global gdtFALTAS table for this worker, only when
    ''' PagoVigencia is NO; otherwise an uncaptured DIASF is left untouched. A captured Cap1 always
    ''' wins.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SINIQUITO
        Try

            Dim TipoCorteAusentismos As String
            Dim FechaCorteFinal As Date
            Dim FechaCorteInicial As Date
            Dim DiasFiniquito, RESTO, A, DiasTotal As Integer
            Dim DiasFinImss, DiasFaltas As Double
            Dim Ausentimos() As DataRow
            Dim FechaAusentimos As String
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            A = 0

            If mCBC.Item("DIASF").Capturado = True Then
                mCBC.Item("DIASF").Total = mCBC.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteInicial = mPERIODO.FechaCorteInicial
                        FechaCorteFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaCorteInicial = mPERIODO.FechaInicial
                        FechaCorteFinal = mPERIODO.FechaFinal
                    End If

                    '20120503
                    If mTRAB.FechaUltimoMov >= FechaCorteInicial And mTRAB.FechaUltimoMov <= FechaCorteFinal Then
                        FechaCorteInicial = mTRAB.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled, so the key stays one string
                    ' literal inside the filter expression.
                    FechaAusentimos = "(cve146='" & mTRAB.Clave.Trim.Replace("'", "''") & "')"

                    Ausentimos = gdtFALTAS.Select(FechaAusentimos)
                    A = Ausentimos.Length

                    ' Payroll type 1 is limited to 6 days, so 9 rows count as 6.
                    If mTRAB.ClaveTipoNomina.Trim = "1" And A > 6 Then
                        A = 6
                    End If

                    mCBC.Item("DIASF").Cap1 = A
                    mCBC.Item("DIASF").Total = A

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ' SINIQUITO
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Lab As Integer = 0
        Try


            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            ' For DVIG, a captured or nonzero Cap1 is used as given; otherwise it is the worker's
            ' DiasTrabajados minus DVAC, so vacation days must already be in DVAC.
            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    ' With PagoConfianza on, a non-SA worker in a month-end period of at least 15
                    ' days who worked more than 15 is paid 15 days. Example: 16 days worked and 3
                    ' on vacation give 12 instead of 13.
                    If gPARAMS02.PagoConfianza = True Then
                        If mTRAB.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin = True Then
                            If mPER.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If

                ' Negative results, such as more vacation days than days worked, are floored at 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ' SINIQUITO
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts DAUS as the absences of types F, I, O, P, R, S and PE inside the period's cut
        ' window and subtracts them from DVIG, flooring at 0. DVIG must be computed first, and
        ' running this a second time would subtract the absences twice.
        Try

            Dim DiasVigentes As Integer
            Dim Ausentimos() As DataRow
            Dim FechaAusentimos As String
            Dim A, B, MesActual, Ejer, DiasAusTotales As Integer
            Dim dtAUS As DataTable
            Dim FechaInicial, FechaFinal As Date
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            MesActual = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            Ejer = CInt(mPER.FechaCorteFinal.Year.ToString)

            If MesActual <= 0 Then
                MesActual = 12
                Ejer = Ejer - 1
            End If

            FechaInicial = CDate("23/" & CStr(MesActual) & "/" & CStr(Ejer))
            FechaFinal = CDate("22/" & CStr(mPER.FechaCorteFinal.Month.ToString) & "/" & _
                               CStr(mPER.FechaCorteFinal.Year.ToString))

            ' The filter uses FechaCorteInicial and FechaCorteFinal of the period; with no absence
            ' table the count is 0.
            dtAUS = mTRAB.GetAusentismos()
            If Not dtAUS Is Nothing Then
                FechaAusentimos = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") _
                                  & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") _
                                  & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Ausentimos = dtAUS.Select(FechaAusentimos)
                DiasAusTotales = Ausentimos.Length
            End If

            mCBC.Item("DAUS").Total = 0

            mCBC.Item("DAUS").Total = DiasAusTotales

            mCBC.Item("DVIG").Total -= mCBC.Item("DAUS").Total

            If mCBC.Item("DVIG").Total < 0 Then
                mCBC.Item("DVIG").Total = 0
            End If



        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ' SINIQUITO
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net pay TOTA = PERC - DEDU to a whole amount and books the difference as REDO
        ' inside DEDU, so PERC - DEDU equals the rounded net again.
        Try

            Dim parte_entera, REDO As Double
            Dim mCBC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'CALCULAR EL TOTAL
            mCBC.Item("TOTA").Total = mCBC.Item("PERC").Total - mCBC.Item("DEDU").Total

            ' Math.Round to zero decimals rounds halves to even. Example: 1234.56 gives 1235 and a
            ' REDO of -0.44, so DEDU falls by 0.44, while 1234.50 gives 1234 and a REDO of 0.50.
            parte_entera = Math.Round(mCBC.Item("TOTA").Total, 0)

            REDO = mCBC.Item("TOTA").Total - parte_entera
            REDO = Math.Round(REDO, 2)

            mCBC.Item("REDO").Total = REDO
            mCBC.Item("TOTA").Total = parte_entera

            mCBC.Item("DEDU").Total += mCBC.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares one exempt cap among concepts 32, 32A and 33, filling them in that order, and writes
    ''' EX32, EX32A and EX33 along with each concept's Exento and Gravado. It must run after the
    ''' methods that set those Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Antiguedad As Double
            Dim SalarioMinimoDF, Exento, TotalGravado, TotalExento As Double
            Dim PrimaAntiguedad, Indem3meses_Procan, Indem20_d_a As Double
            Dim AntigUMA As Double
            ' Para calcular el Exento.
            Dim TotalIndemnizados, IndemnizadosRestantes As Double
            Dim AntiguedadTrabajador As Integer

            ' Years are rounded to the nearest whole number, halves to even, and the cap is
            ' SalarioMinimoDf times 90 per year. Example: 250 and 4 years give 90000.
            AntiguedadTrabajador = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            AntigUMA = SalarioMinimoDF * 90 * AntiguedadTrabajador

            TotalGravado = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total _
                           + mCONCEPTOS.Item("33").Total
            Indem3meses_Procan = mCONCEPTOS.Item("32").Total
            Indem20_d_a = mCONCEPTOS.Item("32A").Total
            PrimaAntiguedad = mCONCEPTOS.Item("33").Total
            TotalExento = 0
            Exento = 0
            IndemnizadosRestantes = 0

            If TotalGravado > 0 Then
                ' When the three totals together fit under the cap, each one is wholly exempt.
                If TotalGravado <= AntigUMA Then
                    TotalExento = Indem3meses_Procan
                    IndemnizadosRestantes = Indem20_d_a
                    Exento = PrimaAntiguedad
                Else
                    ' Otherwise 32 takes from the cap first, then 32A takes what remains, and 33
                    ' takes the rest. Example: a cap of 90000 with totals of 60000, 40000 and
                    ' 10000 gives 60000, 30000 and 0 exempt.
                    If Indem3meses_Procan >= AntigUMA Then
                        TotalExento = AntigUMA
                    Else
                        TotalExento = Indem3meses_Procan
                        If Indem20_d_a >= AntigUMA - TotalExento Then
                            IndemnizadosRestantes = AntigUMA - TotalExento
                        Else
                            IndemnizadosRestantes = Indem20_d_a
                            If PrimaAntiguedad >= AntigUMA - TotalExento - IndemnizadosRestantes Then
                                Exento = AntigUMA - TotalExento - IndemnizadosRestantes
                            Else
                                Exento = PrimaAntiguedad
                            End If
                        End If
                    End If
                End If
            Else
                ' A combined total of zero or less leaves nothing exempt.
                TotalExento = 0
                IndemnizadosRestantes = 0
                Exento = 0
            End If

            mCONCEPTOS.Item("EX32").Total = TotalExento
            mCONCEPTOS.Item("EX32A").Total = IndemnizadosRestantes
            mCONCEPTOS.Item("EX33").Total = Exento

            mCONCEPTOS.Item("32").Exento = TotalExento
            mCONCEPTOS.Item("32A").Exento = IndemnizadosRestantes
            mCONCEPTOS.Item("33").Exento = Exento

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Procesadores"

    ''' <summary>
    ''' Runs the settlement calculation for one worker over one period, filling mCONCEPTOS in a
    ''' fixed order in which each step reads totals written by earlier steps. The methods defined in
    ''' this class catch their own exceptions, so when one of them fails it shows a message and the
    ''' sequence continues with whatever that step left.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            ' Ejecutar_Conceptos is Me, so Overridable methods such as
            ' d_51_ISPT_ProyectaSUBSMen_FIN dispatch to a derived class's version when there is
            ' one.
            Dim Ejecutar_Conceptos As CLS_PRIRERA_fin = Me
            ' Absence and leave day counts run first; formulas later in the sequence read them
            ' from mCONCEPTOS, such as DAUS in the union fee and the voucher complement.
            Ejecutar_Conceptos.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The SEPD count is run only for periods whose Categoria is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                Ejecutar_Conceptos.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            Ejecutar_Conceptos.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime uses the settlement formula above, which zeros 10, 11 and EX10 before
            ' adding to PGR1 and EXEN.
            Ejecutar_Conceptos.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation must run before the vacation premium, because it writes DVAC
            ' and seeds concept 21 with the vacation days.
            Ejecutar_Conceptos.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Ejecutar_Conceptos.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Ejecutar_Conceptos.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The aguinaldo step reads the year's EX30 accumulation from mANUALES to size its
            ' remaining exempt cap.
            Ejecutar_Conceptos.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            '*****************************MONTOS DE INDEMNIZACION.*************************************
            Ejecutar_Conceptos.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Ejecutar_Conceptos.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Ejecutar_Conceptos.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exemption split runs after 32, 32A and 33 are all set, and replaces the fully
            ' taxable split that 32A gave itself.
            Ejecutar_Conceptos.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed here with the F flag, before the steps that read it.
            Ejecutar_Conceptos.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Vouchers come after the DNOM, DVIG, SEPD and DPEND counts they are priced on.
            Ejecutar_Conceptos.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Ejecutar_Conceptos.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Ejecutar_Conceptos.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Ejecutar_Conceptos.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The aggregate concepts are computed only after every perception step has run.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Ejecutar_Conceptos.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Balances and deductions are applied with LiqPrestamos before the tax step.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' An ISPTProyectaPeriodo of 1 or 3 uses the monthly projection defined in this class,
            ' 2 uses d_51_ISPT_Proyecta, and any other value computes no tax.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    Ejecutar_Conceptos.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Ejecutar_Conceptos.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Ejecutar_Conceptos.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            Ejecutar_Conceptos.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Ejecutar_Conceptos.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Deduction 53 copies the 45 Total that was set earlier in the sequence.
            Ejecutar_Conceptos.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Ejecutar_Conceptos.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 56 is computed only when days worked remain, and d_66_SEGURO_VIVIENDA_FIN_
            ' below needs a nonzero 56 and sits behind the same guard.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Ejecutar_Conceptos.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Ejecutar_Conceptos.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Ejecutar_Conceptos.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Ejecutar_Conceptos.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Ejecutar_Conceptos.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Ejecutar_Conceptos.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed, and DEDU computed, after the deductions and provisions, before
            ' the final payment-level steps.
            Ejecutar_Conceptos.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Ejecutar_Conceptos.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Ejecutar_Conceptos.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Setting the variable to Nothing only drops this local alias of Me.
            Ejecutar_Conceptos = Nothing

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
#End Region

End Class
End Namespace
