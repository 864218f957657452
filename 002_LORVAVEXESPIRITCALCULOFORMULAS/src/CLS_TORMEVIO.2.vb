' Calculates TORMEVIO payroll concepts on a concept collection keyed by string codes such as "05",
' "DPEND", "08A", "10", "EX10", "PGR1" and "EXEN", changing each item's Total, Cap1, Exento and
' Gravado in place. Each p_ method either takes a captured value (Capturado/Cap1) or derives a
' Total, then splits it into Exento and Gravado, with Gravado always Total minus Exento. Several
' methods add into the shared accumulators PGR1, PGR2 and EXEN, and 08A/08B read the Total of
' concept "31", so the order in which the caller runs the concepts changes the results.
' p_10_HORAS_EXTRAS_ groups time records by week and calls the private helpers for double and
' triple hours, carrying one exemption cap per week across concepts 10, 17, 18 and 10C. Every
' method catches its own exceptions and shows them in a message box instead of rethrowing, so a
' failure leaves whatever totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' Clase parcial que contiene todos los conceptos de calculo
''' para la compañia TORMEVIO
''' </summary>
Partial Public Class CLS_TORMEVIO : Implements I_FORMULARIO


#Region "PERCEPCIONES"

#Region "Asistencias"

    ''' <summary>
    ''' Works out pending days and their amount. A capture on DPEND (days) wins over a capture on 05
    ''' (amount); days are derived only when neither is captured and Operacion is "N".
    ''' </summary>
    Public Overloads Function p_05_DiasPendientes( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                 ByVal Operacion As String _
                 )


        Try
            With mCONCEPTOS

                ' Both totals start at zero so that a recalculation never keeps an old value; any
                ' path that assigns nothing leaves 05 at zero, fully taxable.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' If both items are captured, the DPEND days win and overwrite 05's Cap1 with that
                ' day count.
                If .Item("DPEND").Capturado Then

                    ' Asignar el valor del concepto de entrada si existe
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 3 captured days at a SueldoDiario of 400 give a 05 Total of
                        ' 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ' A capture on 05 is taken as an amount and copied as is, with no multiplication
                ' by the daily salary.
                ElseIf .Item("05").Capturado Then

                    ' Asignar el valor del concepto de entrada si existe
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                Else

                    ' Any other operation code leaves both totals at zero when nothing is
                    ' captured.
                    If Operacion.Trim = "N" Then

                        ' Applies to a worker with no earnings in the previous period whose last
                        ' movement is "A" or "R"; the days are counted from that movement's date.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                            ' The movement date must fall inside the previous period, both ends
                            ' included; otherwise no days are paid.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                ' DateDiff counts day boundaries, so the movement day counts but
                                ' the period's first day does not: a movement on the 10th and a
                                ' period starting on the 16th give 6 days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A start date that comes before the movement date would give a
                                ' negative count, so it is clamped to zero.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                            ' With no last movement recorded (blank after Trim), the hiring date
                            ' takes its place under the same previous-period range test.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If

                        End If

                    End If

                End If

                ' No part of the pending-days amount is exempt.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "No Gravadas"

    ''' <summary>
    ''' Copies a captured amount into Total and marks the whole amount exempt. Without a capture,
    ''' Total keeps whatever value it already held. Nothing is added to the PGR accumulators.
    ''' </summary>
    Public Overloads Function p_06_RembolsoInfonavit( _
                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                  )

        Try
            With mCONCEPTOS

                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount as Total and adds it to PGR1. All of it is taxable.
    ''' </summary>
    Public Overloads Function p_07_CompensacionRET( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                 )

        Try
            With mCONCEPTOS

                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                ' PGR1 is added to, not assigned, so its value depends on every concept that has
                ' already run in the same calculation.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 07: the captured amount becomes Total, is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Overloads Function p_08_CompensacionEXT( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                 )

        Try
            With mCONCEPTOS

                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the gap between a monthly ceiling and concept 31, or the captured amount. The derived
    ''' value needs an active worker whose CategoriaFactor is "S", and it is added to PGR2 instead
    ''' of PGR1.
    ''' </summary>
    Public Overloads Function p_08A_CompensacionCCT( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )

        Try
            With mCONCEPTOS
                Dim CCT As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08A").Total = 0
                ' The kardex is loaded before Activo and CategoriaFactor are read below.
                CCT.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    If CCT.Activo And CCT.CategoriaFactor = "S" Then

                        ' The ceiling base is the daily UMA when AplicaUma is exactly "SI", and
                        ' the DF minimum wage otherwise; IIf evaluates both global values either
                        ' way.
                        Dim Tope_uma_sm As Double = IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim monto_tope_mensual As Double
                        ' 16 daily bases form the ceiling: with a base of 100 it is 1600.
                        monto_tope_mensual = Tope_uma_sm * 16

                        ' When concept 31 is zero nothing is derived and 08A stays zero. Example:
                        ' ceiling 1600 and 31 at 1200 give 400; 31 at 2000 gives a negative
                        ' result, clamped to 0.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = monto_tope_mensual - .Item("31").Total
                            If .Item("08A").Total < 0 Then .Item("08A").Total = 0

                        End If

                    End If

                End If

                ' Only 08A feeds PGR2 in the code shown here.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    'BONO ANUAL
    Public Overloads Function p_08B_BonoAnual( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
               )

        ' Same ceiling-minus-31 rule as 08A but without the Activo and CategoriaFactor test, and
        ' the result goes to PGR1. Concept 31 must already hold its Total for the derived value to
        ' be non-zero.
        Try
            With mCONCEPTOS
                Dim CCT As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08B").Total = 0
                CCT.LoadKardexBasico()

                If .Item("08B").Capturado Then
                    .Item("08B").Total = .Item("08B").Cap1
                Else

                    Dim Tope_uma_sm As Double = IIf(mCONCEPTOS.Item("08B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim monto_tope_mensual As Double
                    monto_tope_mensual = Tope_uma_sm * 16

                    If .Item("31").Total <> 0 Then
                        .Item("08B").Total = monto_tope_mensual - .Item("31").Total
                        If .Item("08B").Total < 0 Then .Item("08B").Total = 0

                    End If
                End If

                ' All of 08B is taxable and is added to the PGR1 accumulator.
                .Item("PGR1").Total += .Item("08B").Total

                .Item("08B").Exento = 0
                .Item("08B").Gravado = .Item("08B").Total - .Item("08B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08B_BonoAnual : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Horas extras"

    ''' <summary>
    ''' Spreads weekly overtime into doubles (10), triples (11), holidays (17), rest days (18) and
    ''' fixed hours (10C), exempting amounts up to one cap per week and finally adding EX10, EX17
    ''' and EX18 into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
                    )

        ' With no time records the method returns at once and changes nothing.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Only these three totals are reset. Cap1, Exento and the 17, 18, 10C,
                        ' EX17 and EX18 items are added to, so they carry whatever value they held
                        ' on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        ' Variable que contador de decremento 
                        ' para obtener la base de do los montos gravados
                        Dim Decremento As Double

                        Dim ConceptoHTres As Double()

                        Dim Base_Horas As Double
                        Dim Horas_Extras_Ant As Double = 0

                        Dim SemanaRS As Integer
                        Dim Horas_FALTA As Double

                        Dim ConceptoHDos As Double()
                        Dim ConceptoCT As Double()
                        Dim ConceptoCF As Double()
                        Dim ConceptoCCV As Double()

                        '  Filtros  
                        '  * Separar por semana de calculo
                        Dim mTIEMPOS As CLS_TIEMPoEXTRA = Nothing
                        Dim F As CLS_TIEMPoEXTRA
                        Dim FTiempos As CLS_TIEMPoEXTRA_COLLECTION
                        Dim PosRS As Integer

                        ' The first pass merges the records into one CLS_TIEMPoEXTRA per week,
                        ' keyed by the week number as text.
                        FTiempos = New CLS_TIEMPoEXTRA_COLLECTION

                        PosRS = 0

                        ' Only consecutive records with the same Semana are merged, so the input
                        ' is expected sorted by week.
                        For Each F In mCONCEPTOSHrs

                            ' PosRS ends up as the count of every input record, and that single
                            ' value is passed as Decremento for every week.
                            PosRS += 1


                            If F.Semana <> SemanaRS Then
                                mTIEMPOS = New CLS_TIEMPoEXTRA
                                mTIEMPOS.ClaveConcepto = F.Semana.ToString

                            Else
                                ' A record for the same week as the one before it reuses the entry
                                ' already stored under that week's key, so its amounts add onto
                                ' it.
                                mTIEMPOS = FTiempos.Item(F.Semana.ToString())

                            End If

                            With mTIEMPOS

                                .DescansoActuales += F.DescansoActuales
                                .DescansoAnteriores += F.DescansoAnteriores
                                .DescansoTotal += F.DescansoTotal

                                .FestivoActual += F.FestivoActual
                                .FestivoAnteriores += F.FestivoAnteriores
                                .FestivoTotal += F.FestivoTotal

                                .HorasExtraActuales += F.HorasExtraActuales
                                .HorasExtraAnteriores += F.HorasExtraAnteriores
                                .HorasExtraTotales += F.HorasExtraTotales
                                .HorasExtra_fijas += F.HorasExtra_fijas

                                .ClavePeriodo = F.ClavePeriodo
                                .Semana = F.Semana

                                FTiempos.Add(mTIEMPOS)
                                SemanaRS = F.Semana

                            End With

                        Next

                        SemanaRS = 0
                        ' Base for the weekly cap: daily UMA if concept 10 is flagged Exento_UMA,
                        ' otherwise the DF minimum wage.
                        Base_Horas = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each F In FTiempos

                            ' The cap is declared with an initializer inside the loop, so it
                            ' starts fresh for each grouped week. Example: a base of 100 gives
                            ' 500, or 1000 for a period category starting with "Q".
                            Dim Horas_Dia_Aguinaldo As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim Monto_Tope_Aguinaldo As Double = Base_Horas * Horas_Dia_Aguinaldo

                            ' The running exemption passed to the helpers restarts whenever the
                            ' week changes.
                            If F.Semana <> SemanaRS Then
                                ' Se asigna valor 0 a la variable de los montos gravados
                                ' para cada semana.
                                Horas_Extras_Ant = 0
                            End If

                            Decremento = PosRS

                            Dim S1 As Integer
                            ' Hours up to the threshold (9, or 18 for "Q" categories) are paid
                            ' double and the rest triple: 12 weekly hours give 9 doubles and 3
                            ' triples, while 7 hours give 7 doubles and no triples.
                            Dim ACuM As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            S1 = ACuM
                            F.HorasExtraDobles += IIf(F.HorasExtraActuales >= S1, S1, F.HorasExtraActuales)
                            F.HorasExtraTriples += IIf(F.HorasExtraActuales >= S1, F.HorasExtraActuales - S1, 0)


                            If Not mTIEMPOS.IsSemanaTrunca Then

                                ' By the helper's layout, index 0 is the amount, 1 the exempt
                                ' part, 2 the taxable part and 3 the exemption accumulated
                                ' including this call.
                                ConceptoHDos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, F.HorasExtraDobles, 0, CInt(Decremento), Horas_Extras_Ant, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += F.HorasExtraDobles

                                .Item("10").Total += ConceptoHDos(0)  ' ConceptoHDos(0) Lo que resulta obtener de esto es la parte del total correspondiente a las Horas_extras dobles 2 veces el salario diario
                                Horas_Extras_Ant += ConceptoHDos(3)

                                Horas_FALTA = ConceptoHDos(1)

                                ' Once the exempt part reaches the week's cap, only the cap is
                                ' exempted and the cap is used up: with a cap of 500 and an exempt
                                ' part of 600, EX10 and 10's Exento each grow by 500.
                                If Horas_FALTA >= Monto_Tope_Aguinaldo Then

                                    .Item("EX10").Total += Monto_Tope_Aguinaldo
                                    .Item("10").Exento += Monto_Tope_Aguinaldo
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Monto_Tope_Aguinaldo = 0

                                Else

                                    ' Below the cap the whole exempt part is exempted, the taxable
                                    ' part goes to PGR1 and the cap shrinks: a cap of 500 and 200
                                    ' exempt leave 300 for the concepts that follow.
                                    .Item("EX10").Total += ConceptoHDos(1)
                                    .Item("PGR1").Total += ConceptoHDos(2)

                                    .Item("10").Exento += ConceptoHDos(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    Monto_Tope_Aguinaldo -= ConceptoHDos(1)

                                    Monto_Tope_Aguinaldo = IIf(Monto_Tope_Aguinaldo <= 0, 0, Monto_Tope_Aguinaldo)

                                End If

                                ' Triple hours never get an exempt part, so all of the amount goes
                                ' into both 11's Total and PGR1.
                                ConceptoHTres = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, F.HorasExtraTriples)

                                .Item("11").Cap1 += F.HorasExtraTriples
                                .Item("11").Total += ConceptoHTres(0)
                                .Item("PGR1").Total += ConceptoHTres(2)

                                ' Exento is assigned zero rather than accumulated, keeping 11
                                ' fully taxable across weeks.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' The holiday result is used in the same slots as the double-hour
                                ' result: 0 the amount, 1 the exempt candidate, 3 added to the
                                ' running exemption.
                                ConceptoCF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, F.FestivoActual, 0, Decremento, Horas_Extras_Ant, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += F.FestivoActual
                                .Item("17").Total += ConceptoCF(0)
                                Horas_Extras_Ant += ConceptoCF(3)

                                Horas_FALTA = ConceptoCF(1)

                                ' The first branch runs when the exempt candidate reaches the
                                ' remaining cap, or when cap remains and holidays were worked this
                                ' week with a non-zero 17 total.
                                If Horas_FALTA >= Monto_Tope_Aguinaldo Or (Monto_Tope_Aguinaldo > 0 And .Item("17").Total <> 0 And F.FestivoActual > 0) Then

                                    If Monto_Tope_Aguinaldo > 0 Then

                                        .Item("EX17").Total += ConceptoCF(1)
                                        .Item("17").Exento += ConceptoCF(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Monto_Tope_Aguinaldo = 0

                                    Else

                                        If .Item("17").Total <> 0 And Horas_FALTA > 0 Then
                                            ' Adds nothing to the exempt part but still refreshes
                                            ' Gravado and closes the cap for the rest of the week.
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            Monto_Tope_Aguinaldo = 0
                                        End If

                                    End If

                                Else
                                    ' A non-zero exempt candidate under the cap is exempted in
                                    ' full and taken off the cap, which is clamped at zero.
                                    If Horas_FALTA <> 0 Then

                                        .Item("EX17").Total += (Horas_FALTA)
                                        .Item("17").Exento += (Horas_FALTA)

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        Monto_Tope_Aguinaldo = Monto_Tope_Aguinaldo - (Horas_FALTA)
                                        Monto_Tope_Aguinaldo = IIf(Monto_Tope_Aguinaldo <= 0, 0, Monto_Tope_Aguinaldo)

                                    Else

                                        If .Item("17").Total <> 0 And Horas_FALTA > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            Monto_Tope_Aguinaldo = 0
                                        End If

                                    End If

                                End If

                                ' Rest days follow the same pattern and draw on whatever cap the
                                ' doubles and holidays left for the week.
                                ConceptoCT = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, F.DescansoActuales, 0, Decremento, Horas_Extras_Ant, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += F.DescansoActuales
                                .Item("18").Total += ConceptoCT(0)
                                Horas_Extras_Ant += ConceptoCT(3)

                                ' For rest days the cap comparison and the amount exempted
                                ' below both use index 1 of the result.
                                Horas_FALTA = ConceptoCT(1)

                                ' When the candidate meets or passes a positive remaining cap,
                                ' only the remainder is exempted: a cap of 300 and a candidate of
                                ' 450 exempt 300, and the other 150 stays taxable through Gravado.
                                If Horas_FALTA >= Monto_Tope_Aguinaldo And Monto_Tope_Aguinaldo > 0 Then

                                    .Item("EX18").Total += Monto_Tope_Aguinaldo
                                    .Item("18").Exento += Monto_Tope_Aguinaldo
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Monto_Tope_Aguinaldo = 0

                                Else
                                    ' A positive candidate strictly below a positive cap is
                                    ' exempted whole and taken off the cap.
                                    If (Horas_FALTA > 0) And (Monto_Tope_Aguinaldo > 0) And (Horas_FALTA < Monto_Tope_Aguinaldo) Then

                                        .Item("EX18").Total += ConceptoCT(1)
                                        .Item("18").Exento += ConceptoCT(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        Monto_Tope_Aguinaldo = Monto_Tope_Aguinaldo - ConceptoCT(1)

                                        Monto_Tope_Aguinaldo = IIf(Monto_Tope_Aguinaldo <= 0, 0, Monto_Tope_Aguinaldo)

                                    Else

                                        ' Otherwise, for example once the cap has reached zero,
                                        ' nothing more is exempted and the cap stays at zero.
                                        If .Item("18").Total <> 0 And Horas_FALTA >= 0 Then

                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            Monto_Tope_Aguinaldo = 0
                                        End If

                                    End If

                                End If

                                ' Fixed hours share EX10 with concept 10, so EX10 ends up holding
                                ' the exemptions of both.
                                ConceptoCCV = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, F.HorasExtra_fijas, 0, CInt(Decremento), Horas_Extras_Ant, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += F.HorasExtra_fijas
                                .Item("10C").Total += ConceptoCCV(0)
                                Horas_Extras_Ant += ConceptoCCV(1)

                                Horas_FALTA = ConceptoCCV(1)

                                ' Same cap logic as rest days: the remaining cap is exempted when
                                ' the candidate reaches it, the whole candidate when it is
                                ' smaller, and nothing when no cap is left.
                                If Horas_FALTA >= Monto_Tope_Aguinaldo And Monto_Tope_Aguinaldo > 0 Then

                                    .Item("EX10").Total += Monto_Tope_Aguinaldo
                                    .Item("10C").Exento += Monto_Tope_Aguinaldo
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Monto_Tope_Aguinaldo = 0

                                Else
                                    If (Horas_FALTA > 0) And (Monto_Tope_Aguinaldo > 0) And (Horas_FALTA < Monto_Tope_Aguinaldo) Then

                                        .Item("EX10").Total += ConceptoCCV(1)
                                        .Item("10C").Exento += ConceptoCCV(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        Monto_Tope_Aguinaldo = Monto_Tope_Aguinaldo - ConceptoCCV(1)

                                        Monto_Tope_Aguinaldo = IIf(Monto_Tope_Aguinaldo <= 0, 0, Monto_Tope_Aguinaldo)

                                    Else


                                        If .Item("10C").Total <> 0 And Horas_FALTA >= 0 Then

                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            Monto_Tope_Aguinaldo = 0
                                        End If

                                    End If

                                End If

                                ' Records the week just processed, so the next entry resets the
                                ' running exemption only when its week differs.
                                SemanaRS = F.Semana

                            End If

                        Next

                        ' EXEN is added to, not assigned, and it also picks up any EX17 or EX18
                        ' value held before this method ran.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly wage (SueldoDiario / 8). It returns a
    ''' four-slot array with the amount in 0 and the same amount as taxable in 2, leaving 1 and 3 at
    ''' zero. Example: a daily wage of 400 and 3 hours give 50 × 3 × 3 = 450. Zero or negative hours
    ''' return all zeros; after an exception the function returns Nothing, so the caller's indexing
    ''' fails and is caught there.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim Concepto(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then

                    '' Calculo de las horas triples
                    '' -----------------------------------------------------------------
                    Concepto(0) = .SueldoDiario / 8 * 3 * Horas
                    Concepto(2) = Concepto(0)


                    Concepto(2) = Concepto(0)

                End If

            End With

            Return Concepto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

        End Try

    End Function

#Region "Horas extras con limites de exencion 02/04/2020 NEGATIVAS"

    ''' <summary>
    ''' Prices double hours and splits them into exempt and taxable parts under a weekly ceiling
    ''' Result, which is the UMA or the minimum wage times 5 (10 for "Q" categories). Worked case
    ''' with a minimum wage of 200, ExentoUMA off and a weekly period: Result is 1000, and a daily
    ''' wage of 400 with 9 hours gives 900, of which half (450) is exempt. With AcumEx 0 that leaves
    ''' 450 taxable and a slot-3 value of 450. With AcumEx 700 the sum passes 1000, so 300 is
    ''' exempt, 600 is taxable and slot 3 becomes 1000. Zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Try

            With mPERIODO
                With mTRABAJADOR

                    ' Five slots: 0 amount, 1 exempt, 2 taxable, 3 exemption accumulated after
                    ' this call; slot 4 is never written.
                    Dim Concepto(4) As Double

                    If Horas > 0 Then

                        Dim Salario_Minimo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim est_fac_2 As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim Result As Double = Salario_Minimo * est_fac_2

                        Concepto(0) = .SueldoDiario / 8 * 2 * Horas

                        ' The all-exempt test always compares against the minimum wage, even
                        ' when ExentoUMA selects the UMA as the cap base. In this branch index
                        ' 2 (taxable) stays 0 unless the running cap below cuts the exempt part.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            Concepto(1) = Concepto(0)
                            Concepto(3) = Concepto(0)

                        Else

                            ' Above the minimum wage, half of the amount is exempt, limited to
                            ' Result; anything over Result stays taxable.
                            If Concepto(0) / 2 <= Result Then

                                Concepto(1) = Concepto(0) / 2
                                Concepto(2) = Concepto(0) / 2
                                Concepto(3) = Concepto(0) / 2

                            Else

                                Concepto(1) = Result
                                Concepto(2) = Concepto(0) - Result
                                Concepto(3) = Result

                            End If

                        End If

                        '' Calculo para las horas extras dobles 
                        '' -----------------------------------------------------------------
                        If AcumEx + Concepto(3) > Result Then
                            ' Reached only when the earlier exemption (AcumEx) plus this call's
                            ' exemption exceeds Result: the exemption shrinks to what is left
                            ' under Result, never below zero, and the rest becomes taxable.
                            Concepto(1) = (Result - AcumEx)
                            If Concepto(1) < 0 Then Concepto(1) = 0
                            Concepto(2) = Concepto(0) - Concepto(1)
                            Concepto(3) = Result
                        Else
                            ' Under the ceiling, slot 3 carries the new running total so that the
                            ' caller can pass it on to the next concept.
                            Concepto(3) = AcumEx + Concepto(3)
                        End If

                    End If

                    ' A new array is built on every call, so callers may keep the returned values
                    ' without them being overwritten.
                    Return Concepto

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try

    End Function

#End Region


#End Region

#End Region

End Class
