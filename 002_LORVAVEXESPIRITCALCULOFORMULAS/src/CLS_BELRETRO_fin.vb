' Computes a worker's settlement (finiquito) payroll on top of the base CLS_BELRETRO routines.
' Every method reads and writes entries of a concept collection indexed by concept code. Most
' methods first honour a manual capture (Capturado with Cap1, Cap2 or Cap3), and only otherwise
' derive Total from salary, dates, balances, gPARAMS02 parameters or earlier accumulations. Exempt
' and taxable parts go to Exento, Gravado and EX-prefixed concepts, and taxable amounts are summed
' into PGR1, PGR2 or PGR3. ProcesarCalculoFiniquito fixes the order (day counts, perceptions,
' totals, tax, deductions, provisions and net) because later steps read values written by earlier
' ones. Each routine in this class catches its own exceptions and shows them in a message box, so
' a failing concept keeps the values it had reached and the sequence moves on.
Imports System.Runtime.InteropServices
Imports Minetra.IconzusLogic.Comun
Imports Minetra.IconzusLogic.Nomina
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Public Class CLS_BELRETRO_fin
    Inherits CLS_BELRETRO
    Private OPERACION As String

#Region "DEFINICION de clase "
#End Region

#Region "23/04/2019 Private Captura"
#End Region

#Region "10/04/2019 Percepciones Normales"
#Region "10 HORAS EXTRAS DOBLES"
    ''' <summary>
    ''' Prices overtime from captured hours or amounts and splits each result into exempt and
    ''' taxable parts. Concepts 10, 17 and 18 share one exemption ceiling, MontoDobles = Cant × 5 ×
    ''' Dobles, and use it up in that order: 17 can only use what EX10 left, and 18 only what EX10
    ''' plus EX17 left. That is why the order of the three blocks matters. Concept 11 is never
    ''' exempt. Every taxable part is added to PGR1, which this method only ever increases.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            '*****************************
            '24/09/2019 DeclaraCon標te
            '*****************************


            With mCONCEPTOS
                Dim MyTrabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim MyPeriodo As CLS_PERIODO = mPERIODO

                Dim MontoDobles As Double
                Dim MontoTriples As Double

                ' Only these three totals are cleared on entry. An uncaptured 10 or 11 therefore
                ' ends at zero, while 17, 18, EX17 and EX18 keep whatever they held before the
                ' call.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0

                ' Dobles doubles the exemption ceiling when concept 10 has 9 or more captured
                ' hours. Cap1 = 6 gives 1 and a ceiling of Cant × 5; Cap1 = 12 gives 2 and Cant ×
                ' 10. The value comes from concept 10 even when it is used in the 17 and 18 blocks
                ' below.
                Dim Dobles As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 is hours at the double rate: daily salary over 8 hours, times 2, times
                    ' hours, so SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300. Cap2 is a
                    ' ready amount, used only when Cap1 is zero. When both are non-zero neither
                    ' line fires and Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0.0 And .Item("10").Cap2 = 0.0 Then .Item("10").Total = MyTrabajador.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0.0 And .Item("10").Cap2 <> 0.0 Then .Item("10").Total = .Item("10").Cap2
                    ' Cant is the daily reference for the exemption: the UMA value when the
                    ' concept is flagged Exento_UMA, the minimum wage otherwise.
                    Dim Cant As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    MontoDobles = Cant * 5 * Dobles

                    ' A worker whose daily salary does not exceed the reference gets the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If MyTrabajador.SueldoDiario <= Cant Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the reference, half of the overtime is exempt up to the ceiling
                        ' and the rest is taxable. With Cant 100 and Dobles 1 the ceiling is 500.
                        ' A Total of 300 gives 150 exempt and 150 to PGR1. A Total of 1400 has a
                        ' half of 700, which exceeds 500, so EX10 is 500 and PGR1 receives 900.
                        If .Item("10").Total / 2 <= MontoDobles Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = MontoDobles
                            .Item("PGR1").Total += .Item("10").Total - MontoDobles
                            .Item("10").Exento = MontoDobles
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Triple-time hours are priced at daily salary / 8 × 3 per hour and are fully
                ' taxable. SueldoDiario 400 and Cap1 2 give 300, all of it added to PGR1.
                If (.Item("11").Capturado) Then
                    .Item("11").Total = MyTrabajador.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concept 17 prices Cap1 as days at double the daily salary (400 × 2 × 1 = 800),
                ' not as hours. Cap2 is again a direct amount, used when Cap1 is zero.
                If (.Item("17").Capturado) Then
                    If .Item("17").Cap1 <> 0.0 And .Item("17").Cap2 = 0.0 Then .Item("17").Total = MyTrabajador.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0.0 And .Item("17").Cap2 <> 0.0 Then .Item("17").Total = .Item("17").Cap2
                    Dim Cant As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The ceiling is recomputed with this concept's own Cant, so 10 and 17 can use
                    ' different references when their Exento_UMA flags differ.
                    MontoDobles = Cant * 5 * Dobles

                    If MyTrabajador.SueldoDiario <= Cant Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption for 17 is limited to what concept 10 left of the ceiling.
                        ' With ceiling 500, EX10 300 and Total 800, half is 400 and 400 + 300
                        ' exceeds 500. EX17 is then 500 − 300 = 200 and PGR1 receives 800 − 200 =
                        ' 600.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= MontoDobles Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = MontoDobles - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = MontoDobles - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If (.Item("18").Capturado) Then
                    If .Item("18").Cap1 <> 0.0 And .Item("18").Cap2 = 0.0 Then .Item("18").Total = MyTrabajador.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0.0 And .Item("18").Cap2 <> 0.0 Then .Item("18").Total = .Item("18").Cap2
                    Dim Cant As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    MontoDobles = Cant * 5 * Dobles

                    If MyTrabajador.SueldoDiario <= Cant Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 draws on what remains after both EX10 and EX17. With ceiling
                        ' 500, EX10 200, EX17 100 and Total 600, half plus the used part is 300 +
                        ' 300, which exceeds 500. EX18 is then 200 and PGR1 receives 400.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= MontoDobles Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = MontoDobles - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = MontoDobles - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When earlier concepts have already used the whole ceiling, the remainder
                        ' is zero or negative and EX18 is forced to 0.01. The Exento and PGR1
                        ' figures set just above keep the unadjusted remainder. With ceiling 500
                        ' and EX10 500, EX18 becomes 0.01.
                        If .Item("EX18").Total <= 0.0 Then .Item("EX18").Total = 0.01
                    End If

                End If
            End With

        Catch ex As Exception
            ' An exception inside the With block stops the remaining overtime concepts and is
            ' reported with this prefix. Values already written stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "19 Prima Dominical"

    ''' <summary>
    ''' Computes the Sunday premium (19) as days × daily salary × gPARAMS02.PrimaDominical. The
    ''' amount is exempt up to Cant per day and the excess goes to PGR1. Cap2 is used first and
    ''' bypasses every eligibility test. Cap1 is used only when Cap2 is zero and is subject to
    ''' exclusions by worker type, department, position and a Sunday rest day. An excluded worker
    ''' has 19 marked as not captured and keeps the Total it had on entry, because the jump skips
    ''' every assignment.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Prima dominical inicio

            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' The block runs when either count is non-zero or the concept is flagged captured.
                ' With both counts zero and the flag set, neither inner branch fires and nothing
                ' changes.
                If .Item("19").Cap1 <> 0.0 Or .Item("19").Cap2 <> 0.0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0.0 Then
                        ' Cap2 = 2, SueldoDiario 400 and PrimaDominical 0.25 give 2 × 400 × 0.25 =
                        ' 200. The exempt cap is Cant per Sunday, so with Cant 100 the cap is 200
                        ' and the whole 200 is exempt. At SueldoDiario 1000 the Total is 500, EX19
                        ' is 200 and PGR1 receives 300.
                        .Item("19").Total = .Item("19").Cap2 * MyTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim Cant As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Cant * .Item("19").Cap2 Then
                            .Item("EX19").Total = Cant * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - Cant * .Item("19").Cap2
                            .Item("19").Exento = Cant * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' On the Cap1 path the worker is excluded in either of two cases: its trimmed
                    ' type, department or position key appears in the matching gPARAMS02 list, or
                    ' either rest day is DOMINGO. InStr is a substring search, so a key matches
                    ' anywhere inside the list text, not only as a whole entry. On exclusion
                    ' Capturado is cleared and control jumps to SiguienteConcepto.
                    ElseIf .Item("19").Cap1 <> 0.0 Then
                        'Validando si Es permitido el Calculo de la Prima Dominical para el Tipo de trabajador
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, MyTrabajador.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : GoTo SiguienteConcepto
                        'Validando si Es permitido el Calculo de la Prima Dominical para el Departamento
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, MyTrabajador.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : GoTo SiguienteConcepto
                        'Validando si Es permitido el Calculo de la Prima Dominical para el Puesto 
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, MyTrabajador.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : GoTo SiguienteConcepto

                        'Validando con los descanso del Trabajador
                        If MyTrabajador.Descanso1.Trim = "DOMINGO" Or MyTrabajador.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo SiguienteConcepto

                        ' Same pricing and exemption split as the Cap2 path, with Cap1 as the
                        ' number of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * MyTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim Cant As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Cant * .Item("19").Cap1 Then
                            .Item("EX19").Total = Cant * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - Cant * .Item("19").Cap1
                            .Item("19").Exento = Cant * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
' Target of every exclusion jump. Arriving here from one of them leaves Total, EX19, Exento and
' Gravado untouched.
SiguienteConcepto:
            End With
            'Prima dominical fin
        Catch ex As Exception
            ' Failures are reported and swallowed, so the caller carries on with concept 19 in
            ' whatever state it had reached.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "Percepciones Especiales FINIQUITO"

#Region "Vacaciones Proporcion"
    ''' <summary>
    ''' Works out vacation pay for the settlement in concept 20A. It writes the day count to DVAC
    ''' and, when 21 is free, to 21.Cap1 so the vacation premium can be derived from it. A captured
    ''' 20A is priced directly and is fully taxable. Otherwise the day count comes from one of two
    ''' sources. It is proportional to the days elapsed since the last hire anniversary, or, for
    ''' settlement key F09, it is read from a factor table by completed years of service.
    ''' </summary>
    Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Captured: Cap1 is days priced at the daily salary, otherwise Cap2 is the amount;
                ' 5 days at 400 give 2000. All of it goes to PGR1 with no exempt part. Cap1 keeps
                ' the captured days for DVAC below, and is zero when Cap2 was used.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0.0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * MyTrabajador.SueldoDiario
                    Else : .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    'Vacaciones Proporcion VDEM : contador para el motivo de Finiquito

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim AniversarioIngreso As DateTime
                        Dim AniversarioActual As Integer
                        Dim AniversarioDias As Double
                        Dim PorcentajeTotal As Double
                        Dim MontoPrima As Double

                        Dim DiasProporcional As Double = 0

                        ' The anniversary returned by fnUltimoAniversario is moved back one year
                        ' when it falls after FechaBaja. The counted span then starts on an
                        ' anniversary no later than the leave date.
                        AniversarioIngreso = fnUltimoAniversario((mFINIQUITO.FechaIngreso))
                        If mFINIQUITO.FechaBaja < AniversarioIngreso Then AniversarioIngreso = DateAdd(DateInterval.Year, -1, AniversarioIngreso)

                        ' Days since that anniversary, counting both ends: an anniversary 29 days
                        ' before FechaBaja gives 30.
                        AniversarioActual = DateDiff(DateInterval.Day, AniversarioIngreso, mFINIQUITO.FechaBaja) + 1

                        ' Vacation days accrue at PrestacionVacaciones / 365 per day. With 12
                        ' entitled days and 30 elapsed days, PorcentajeTotal is 12 / 365 × 30 ≈
                        ' 0.986 days, and at SueldoDiario 400 the amount is about 394.52.
                        ' DiasProporcional is zero, so the starting value adds nothing.
                        AniversarioDias = MyTrabajador.PrestacionVacaciones / 365
                        PorcentajeTotal = DiasProporcional
                        PorcentajeTotal = PorcentajeTotal + AniversarioDias * AniversarioActual

                        MontoPrima = MyTrabajador.SueldoDiario * PorcentajeTotal
                        Dim MontoVacaciones As Double = (MontoPrima + .Item("20A").Total) * (MyTrabajador.PrestacionPrimaVacacional / 100)

                        ' Cap1 is overwritten with the derived days so that DVAC and the prima
                        ' vacacional seed at the end use them.
                        .Item("20A").Cap1 = PorcentajeTotal
                        .Item("20A").Total = MontoPrima
                        .Item("PGR1").Total += MontoPrima
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing 21 here lets the seeding block at the end copy these
                        ' proportional days into 21.Cap1 and flag it captured, unless 21.Cap3
                        ' holds a value.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' F09 uses completed years of service: inclusive days from FechaIngreso to
                        ' FechaBaja, integer-divided by 365, with a floor of one. 801 days give 2
                        ' years; 200 days give 0, which is raised to 1.
                        Dim MesesCumplidos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        MesesCumplidos = MesesCumplidos \ 365
                        MesesCumplidos = Math.Truncate(MesesCumplidos)
                        MesesCumplidos = IIf(MesesCumplidos <= 0, 1, MesesCumplidos)

                        Dim Dias As Double = 0

                        ' FactoresDiferentes is queried with the company, the SAE and SA keys and
                        ' the year count. A non-Nothing result must hold at least one row; that
                        ' row's VACACIONES_DIF column gives the days, with DBNull read as zero. A
                        ' Nothing result leaves the days at zero.
                        Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", MesesCumplidos)
                        If Not (dtFactores Is Nothing) Then
                            Dim rowFactores As DataRow
                            rowFactores = dtFactores.Rows(0)
                            Dias = IIf(Not IsDBNull(rowFactores("VACACIONES_DIF")), rowFactores("VACACIONES_DIF"), 0)
                        End If

                        ' Unlike the proportional path, the F09 amount is not added to PGR1 here
                        ' and 21 is not cleared, so a previously captured 21 keeps its own values.
                        .Item("20A").Cap1 = Dias
                        .Item("20A").Total = Dias * MyTrabajador.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If

                ' DVAC always receives 20A.Cap1, whichever path ran.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' 21 is seeded only when it has no Cap3, no Cap1 and no capture flag. Once seeded,
                ' p_21_PRIMA_VACACIONAL_FIN_ sees it as captured and calls the captured routine.
                If (mCONCEPTOS.Item("21").Cap3 = 0.0 And mCONCEPTOS.Item("21").Capturado = False) Then
                    If (mCONCEPTOS.Item("21").Cap1 = 0.0 And mCONCEPTOS.Item("21").Capturado = False) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
#End Region

#Region "21 PRIMA VACACIONAL"

#Region "CALCULO FINIQUITO"
    ''' <summary>
    ''' Chooses between the two inherited prima vacacional routines: the captured one (Capturado or
    ''' a non-zero Cap3) or the proportional one. p_20A_VacacionesProporcion runs first and can set
    ''' 21.Capturado with the vacation days, so the automatic settlement path normally ends in the
    ''' captured routine.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    'Proceso de finiquito  Capturado
                    'Proceso Normal si Exite un Anualidad mayo a febrero calculo normal
                    'Calculo para Finiquito 
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "Aguinaldo"

#Region "Aguinaldo Proporcional"

    ''' <summary>
    ''' Computes the year-end bonus (30) for the settlement from one of three sources: a captured
    ''' amount, days proportional to the worked part of the leave year less absences, or, for F09,
    ''' days from the factor table. Whatever the source, the exempt part is capped at 30 × Cant less
    ''' the exemption already accumulated this year in EX30. The excess goes to PGR2 rather than
    ''' PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim MyTrabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' Captured values are amounts, not days: Cap1 first, then Cap2, else zero. In this
                ' case Cap1 keeps the captured figure.
                If .Item("30").Capturado Then
                    'Opcion Variable Aguinaldo Manual
                    If (.Item("30").Cap1 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf (.Item("30").Cap2 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap2
                    Else : .Item("30").Total = 0.0
                    End If
                Else
                    '************************************************************************************************************
                    'CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO
                    '************************************************************************************************************
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' The year comes from FechaBaja. A hire date
                        ' later in that year moves the start to the hire date.
                        Dim FechaVal As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If (mFINIQUITO.FechaIngreso >= FechaVal) Then FechaVal = mFINIQUITO.FechaIngreso


                        'Validando Faltas  F,P,X,S
                        '--------------------------------------------------
                        Dim rowAusentismo() As DataRow
                        Dim dtAusentismos As DataTable
                        Dim Expresion As String
                        Dim AusentismosF As Integer = 0

                        ' Absences of type F, P, X and S between the start date and FechaBaja,
                        ' both inclusive, each take one day off the proportional period. The
                        ' DataTable.Select filter uses # date literals in month/day/year form.
                        ' Without an absence table no days are subtracted.
                        dtAusentismos = MyTrabajador.GetAusentismos
                        If Not (dtAusentismos Is Nothing) Then
                            Expresion = "(fecha_ausentismo>=#" & Format(FechaVal, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rowAusentismo = dtAusentismos.Select(Expresion)
                            AusentismosF = rowAusentismo.Length
                        End If
                        '--------------------------------------------------

                        'Proporcional Desde el 1º de Enero a Fecha de Baja del Trabajador
                        Dim MesesCumplidos As Integer = DateDiff(DateInterval.Day, FechaVal, mFINIQUITO.FechaBaja)
                        MesesCumplidos -= AusentismosF

                        If (mFINIQUITO.FechaBaja >= FechaVal) Then
                            MesesCumplidos += 1
                        Else
                            MesesCumplidos = 0
                        End If

                        ' Bonus days accrue at PrestacionAguinaldo / 365 per counted day. 15
                        ' entitled days and 86 counted days give about 3.53 days, and at
                        ' SueldoDiario 400 an amount of about 1413.70. Cap1 stores the days and
                        ' Total the amount.
                        Dim AguiAnual As Double = MyTrabajador.PrestacionAguinaldo / 365
                        Dim Dias As Integer = MesesCumplidos
                        Dim MontoDias As Double = AguiAnual * Dias * MyTrabajador.SueldoDiario

                        .Item("30").Cap1 = AguiAnual * Dias
                        .Item("30").Total = MontoDias


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Same completed-years count as the F09 path of
                        ' p_20A_VacacionesProporcion: inclusive days integer-divided by 365, at
                        ' least one.
                        Dim MesesCumplidos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        MesesCumplidos = MesesCumplidos \ 365
                        MesesCumplidos = Math.Truncate(MesesCumplidos)
                        MesesCumplidos = IIf(MesesCumplidos <= 0, 1, MesesCumplidos)

                        Dim Dias As Integer = 0

                        Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", MesesCumplidos)
                        If Not (dtFactores Is Nothing) Then
                            Dim rowFactores As DataRow
                            rowFactores = dtFactores.Rows(0)
                            ' AGUINALDO_DIF is read into an Integer, so a fractional factor is
                            ' rounded to whole days before pricing.
                            Dias = IIf(Not IsDBNull(rowFactores("AGUINALDO_DIF")), rowFactores("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = Dias
                        .Item("30").Total = Dias * MyTrabajador.SueldoDiario

                    End If
                End If

                ' The exemption ceiling is 30 days of the reference, less what EX30 has already
                ' accumulated this year, and never below zero. With Cant 100 the ceiling is 3000,
                ' or 2000 after 1000 accumulated. A Total of 2500 then gives EX30 2000 and adds
                ' 500 to PGR2; a Total of 1500 is fully exempt.
                Dim Uma As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Uma -= mANUALES.Item("EX30").AcumuladoAnual

                Uma = IIf(Uma < 0.0, 0, Uma)

                If .Item("30").Total > Uma Then
                    .Item("EX30").Total = Uma
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = Uma
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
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

#End Region

#End Region

#Region "32 INDEMNIZACION"
    ''' <summary>
    ''' Sets the indemnity amount (32) without any exempt or taxable split. A capture is honoured
    ''' only when the settlement key is not F05. The first non-zero of Cap1 (days × daily salary),
    ''' Cap2 or Cap3 (amounts) wins, and the method returns at once. Otherwise the amount comes from
    ''' the CLS_FINIQUITO fields in a fixed priority, priced at SueldoDiario, or for F05 at the rate
    ''' held in 32.Cap3. When all four fields are zero, Total is left unchanged.
    ''' </summary>
    Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If concepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                ' Cap1 of 90 days at SueldoDiario 400 gives 36000. When all three captures are
                ' zero, Total is set to 0.
                If concepto.Cap1 <> 0.0 Then concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario : Exit Function
                If concepto.Cap2 <> 0.0 Then concepto.Total = concepto.Cap2 : Exit Function
                If concepto.Cap3 <> 0.0 Then concepto.Total = concepto.Cap3 : Exit Function
                concepto.Total = 0.0
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        ' A fixed amount is expressed back as days in Cap1: 36000 / 400 = 90.
                        ' Double division by a zero salary yields an infinite or NaN day count
                        ' rather than an exception.
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                        ' Months convert at 30 days each: 3 months give Cap1 90 and, at 400 a day,
                        ' Total 36000.
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05 the daily rate comes from 32.Cap3, even when the concept was
                    ' captured, because a captured F05 falls through to this branch. Cap3 500 and
                    ' 20 indemnity days give 10000.
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / concepto.Cap3
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * concepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * concepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * concepto.Cap3
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32A INDEMNIZACION 20 DIAS AÑO"
    ''' <summary>
    ''' Computes the twenty-days-per-year indemnity (32A), which is fully taxable and added to PGR3.
    ''' Captured values are amounts (Cap1, then Cap2). Automatically, a year count from
    ''' AntiguedadDias is multiplied into Cap1 for settlement key F03, and again for workers with
    ''' Antiguedad of 15 or more. When both conditions hold, the second block repeats the same
    ''' result. When neither holds, Total keeps its previous value and that value is still added to
    ''' PGR3.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim Cant As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("32A").Capturado Then
                'Opcion Variable Manual
                If (mCONCEPTOS.Item("32A").Cap1 <> 0.0) Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf (mCONCEPTOS.Item("32A").Cap2 <> 0.0) Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else : mCONCEPTOS.Item("32A").Total = 0.0
                End If
            Else
                'CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO
                'CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim WNumeroAños As Double
                    WNumeroAños = mFINIQUITO.AntiguedadDias
                    WNumeroAños = WNumeroAños / 365
                    ' Years are rounded up when the fraction reaches 0.49, and otherwise kept with
                    ' their fraction. 3832 days are 10.498 years and become 11; 3700 days stay at
                    ' 10.137. Decimal.Truncate implicitly converts the Double to Decimal for the
                    ' test.
                    If WNumeroAños - Decimal.Truncate(WNumeroAños) >= 0.49 Then
                        WNumeroAños = Decimal.Truncate(WNumeroAños) + 1
                    Else
                        WNumeroAños = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 holds the day base, years × (Antiguedad × 365), and Total prices it at
                    ' SueldoDiario.
                    mCONCEPTOS.Item("32A").Cap1 = WNumeroAños * (mTRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If


                If mTRABAJADOR.Antiguedad >= 15.0 Then
                    Dim WNumeroAños As Double
                    WNumeroAños = mFINIQUITO.AntiguedadDias
                    WNumeroAños = WNumeroAños / 365
                    If WNumeroAños - Decimal.Truncate(WNumeroAños) >= 0.49 Then
                        WNumeroAños = Decimal.Truncate(WNumeroAños) + 1
                    Else
                        WNumeroAños = mFINIQUITO.AntiguedadDias / 365
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = WNumeroAños * (mTRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            '******************************************************************
            mCONCEPTOS.Item("PGR3").Total += mCONCEPTOS.Item("32A").Total
            ' Exento is zero, so the whole 32A amount just added to PGR3 is taxable.
            mCONCEPTOS.Item("32A").Exento = 0.0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 32B GRATIFICACION RETIRO"
    ''' <summary>
    ''' Concept 32B only takes a captured Cap1 as its amount. When it is not captured it keeps its
    ''' previous Total, and no exempt or PGR entry is touched.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "33 PRIMA DE ANTIGUEDAD"
    ''' <summary>
    ''' Computes the seniority premium (33) with the daily salary capped at twice the reference
    ''' Cant. Captured: Cap1 is days at the capped salary, or Cap2 is an amount. Automatically, for
    ''' settlement key F03 or for Antiguedad of 15 or more, the premium is capped salary ×
    ''' PrimaAntiguedad × rounded years, and Cap1 records PrimaAntiguedad. No exempt or taxable
    ''' split is set here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Cant As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Prima de Antiguedad Inicio

            If mCONCEPTOS.Item("33").Capturado Then
                'Opcion Variable Manual
                If (mCONCEPTOS.Item("33").Cap1 <> 0.0) Then
                    ' Cant 100 gives a cap of 200 a day. SueldoDiario 400 is priced at 200, so 10
                    ' Cap1 days give 2000; SueldoDiario 150 is used as it is.
                    If (mTRABAJADOR.SueldoDiario > Cant * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Cant * 2)
                    Else : mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mCONCEPTOS.Item("33").Cap2 <> 0.0) Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else : mCONCEPTOS.Item("33").Total = 0.0
                End If
            Else
                'Opcion Autmatica CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO
                'Opcion Autmatica CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO - CALCULO AUTOMATICO

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim WNumeroAños As Double
                    WNumeroAños = mFINIQUITO.Antiguedad
                    ' Years from mFINIQUITO.Antiguedad round up at a fraction of 0.49 or more and
                    ' are otherwise truncated, unlike 32A, which keeps the fraction. 7.6 becomes 8
                    ' and 7.3 becomes 7. With a capped salary of 200 and PrimaAntiguedad 12, 8
                    ' years give 200 × 12 × 8 = 19200.
                    If WNumeroAños - Decimal.Truncate(WNumeroAños) >= 0.49 Then
                        WNumeroAños = Decimal.Truncate(WNumeroAños) + 1
                    Else : WNumeroAños = Decimal.Truncate(WNumeroAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > Cant * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Cant * 2) * mFINIQUITO.PrimaAntiguedad * WNumeroAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * WNumeroAños
                    End If
                End If

                ' Repeats the same computation for long-service workers; when F03 also applied,
                ' the result is identical.
                If mTRABAJADOR.Antiguedad >= 15.0 Then
                    Dim WNumeroAños As Double
                    WNumeroAños = mFINIQUITO.Antiguedad
                    If WNumeroAños - Decimal.Truncate(WNumeroAños) >= 0.49 Then
                        WNumeroAños = Decimal.Truncate(WNumeroAños) + 1
                    Else : WNumeroAños = Decimal.Truncate(WNumeroAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > Cant * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Cant * 2) * mFINIQUITO.PrimaAntiguedad * WNumeroAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * WNumeroAños
                    End If

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "Percepciones TOTALES"
    ''' <summary>
    ''' Takes a captured Cap1 as the punctuality bonus (40B). Captured or not, the Total present at
    ''' this point, including one left by a routine run earlier, is added to PGR1 and marked fully
    ''' taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '-----------------------------------------------------------------------
            'PREMIO PUNTUALIDAD
            '-----------------------------------------------------------------------

            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus A (41A): a captured Cap2 overrides Cap1, and the resulting amount is
    ''' mirrored into 53E. The Total then counts fully toward PGR1, even when not captured.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO ASISTENCIA  A
            With mCONCEPTOS
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                'Validamos que si el Trabajador Capturo si no Es Capturado
                If (.Item("41A").Capturado) Then
                    If (.Item("41A").Cap2 <> 0.0) Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41C is Cap1 days at the daily salary (2 × 400 = 800), and the same amount is
    ''' written into 40B as fully taxable. In the settlement sequence 40B has already added its
    ''' Total to PGR1 before this runs, so only 41C's 800 reaches PGR1 here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '-----------------------------------------------------------------------
            'PREMIO UADA  con credito		
            '-----------------------------------------------------------------------
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                'Evaluando Si el Rubro (Premio Puntualidad y Asistencia COBRADO Y de la INFONAVIT )
                If (.Item("41C").Capturado) Then
                    .Item("41C").Total = .Item("41C").Cap1 * MyTrabajador.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the worker's savings fund (44), always fully exempt. Captured: the first non-zero of
    ''' Cap1, Cap2, Cap3. Automatic: the balance under key 54 plus the period contribution in
    ''' concept 42, so a balance of 5000 and a concept 42 of 200 give 5200. EX44 is assigned, not
    ''' added to. This must therefore run before p_44A_LiquidacionFondoAhorroEmpresa, which adds to
    ''' it.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                If .Capturado Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' Without a 54 balance, Total and Exento keep their previous values and
                    ' concept 42 is added on top of them.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    ''' Company side of the savings fund (44A), using balance key 54A plus concept 42 and the same
    ''' capture priority. Its exempt amount is added to EX44, so after both methods EX44 holds the
    ''' two exempt parts together.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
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
	
#End Region

#Region "Descuentos Automaticos FIN"
#Region "45_VALES_DE_DESPENSA"

    ''' <summary>
    ''' Computes grocery vouchers (45) for the settlement from a day count, with an exempt ceiling
    ''' of one reference Cant per day. A captured Cap1 or Cap2 gives the amount. Otherwise the
    ''' amount is daily salary × days × a percentage chosen by worker type. When there is an amount
    ''' and Cap2 is zero, the amount is then processed further. It is limited by the ceiling and the
    ''' monthly accumulation, rounded to whole units, and split between EX49/EXEN and PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Datos Para el Calculo del Trabajador

            Dim Activosvigentes As Double = 0

            Activosvigentes += CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Activosvigentes += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

            '--------------------------------------------------------
            'DECLARACION DE VARIABLES 
            '--------------------------------------------------------
            Dim WDias As Integer
            ' Days come from DNOM whenever it is non-zero, otherwise from DVIG; with both zero
            ' WDias stays 0. SEPD and DPEND are then added, and because WDias is an Integer the
            ' sum is rounded on assignment.
            If (mCONCEPTOS.Item("DVIG").Total <> 0.0 And mCONCEPTOS.Item("DNOM").Total = 0.0) Then
                WDias = mCONCEPTOS.Item("DVIG").Total
            ElseIf (mCONCEPTOS.Item("DVIG").Total = 0.0 And mCONCEPTOS.Item("DNOM").Total <> 0.0) Then
                WDias = mCONCEPTOS.Item("DNOM").Total
            ElseIf (mCONCEPTOS.Item("DVIG").Total <> 0.0 And mCONCEPTOS.Item("DNOM").Total <> 0.0) Then
                WDias = mCONCEPTOS.Item("DNOM").Total
            End If
            WDias += mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

            'tradiciones se aplican el acumulado
            Dim WUma As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' WUma × 30 / 30 × WDias reduces to WUma × WDias, so Cant 100 and 15 days give an
            ' exempt ceiling of 1500.
            Dim WExento As Double = WUma * 30

            WExento = (WExento / 30) * WDias

            Dim WMonto As Double = 0.0
            mCONCEPTOS.Item("45").Total = WMonto


            Dim WPorcentaje As Double
            ' A non-zero captured Cap2 replaces Cap1. It also skips the ceiling, rounding and
            ' exempt split below, so the amount is not added to PGR1 here.
            If mCONCEPTOS.Item("45").Capturado Then
                'Prioridad v醠or Capturado
                WMonto = mCONCEPTOS.Item("45").Cap1

                'Validado por la Variable Cap2 
                If mCONCEPTOS.Item("45").Cap2 <> 0.0 Then WMonto = mCONCEPTOS.Item("45").Cap2
            Else
                'calculo Descuento
                If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                    ' Worker types starting with S use ValesDespensaSp and all others
                    ' ValesDespensaCp. SueldoDiario 400, 15 days and a percentage of 0.10 give
                    ' 600.
                    WPorcentaje = gPARAMS02.ValesDespensaSp
                Else : WPorcentaje = gPARAMS02.ValesDespensaCp
                End If
                WMonto = mTRABAJADOR.SueldoDiario * WDias * WPorcentaje
            End If
            ' Total is stored here and again after the cap and rounding below. The exempt split at
            ' the end reads that final Total.
            mCONCEPTOS.Item("45").Total = WMonto

            'VALE DE DESPENSA
            '------------------------------------------------------------------------------
            If (WMonto <> 0.0 And mCONCEPTOS.Item("45").Cap2 = 0.0) Then

                'Agregado 30/01/2013
                'Validamos que el Exento no sea mayor a su exento de Referencia

                If (WExento > 0.0) Then
                    ' When this amount plus what 45 accumulated in the month exceeds the ceiling,
                    ' the amount becomes the full ceiling, not the unused remainder. A ceiling of
                    ' 1500 with 1000 accumulated and 600 computed gives 1500.
                    If (WMonto + mANUALES.Item("45").AcumuladoMensual > WExento) Then WMonto = WExento
                End If

                '*************************************************
                '31/Agosto/2010
                'Si es mayor a medio redondeamos el entero , de caso 
                'contrario solo lo truncamos
                '*************************************************

                If (WMonto - Decimal.Truncate(WMonto)) > 0.5 Then
                    ' Fractions above one half round up and anything else is dropped: 1234.51
                    ' becomes 1235 and 1234.5 becomes 1234.
                    WMonto = Decimal.Truncate(WMonto) + 1
                Else : WMonto = Decimal.Truncate(WMonto)
                End If
                mCONCEPTOS.Item("45").Total = WMonto


                ' The whole Total is exempt while Total plus the monthly accumulation stays within
                ' the ceiling; otherwise the ceiling itself is exempt. A Total of 1500 with 1000
                ' accumulated exceeds 1500, so 1500 is exempt and nothing goes to PGR1. A Total of
                ' 400 with nothing accumulated is fully exempt. The exempt figure is recorded in
                ' EX49 and added to EXEN.
                Dim Exenta As Double = IIf((mCONCEPTOS.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= WExento), mCONCEPTOS.Item("45").Total, WExento)
                mCONCEPTOS.Item("EX49").Total = Exenta
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("49").Exento = Exenta
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "Complemento por Vales Proporcional"
    ''' <summary>
    ''' Computes the voucher complement (45A) only from a capture. Cap2 is an amount; Cap1 is a
    ''' monthly figure prorated over the current days and capped at 30 days of the reference,
    ''' rounded. Without a capture Total stays zero. Whatever results is fully taxable and added to
    ''' PGR1. The day concepts it reads must already hold their values, which is why it runs after
    ''' the day and absence routines.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                mPERIODO As CLS_PERIODO,
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                mANUALES As CLS_COLLECTION_CONCEPTOS,
                mSALDOS As CLS_SALDOS_COLLECTION,
                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            '          Si [73].[DVIG] + [73].[DVAC] + [73].[DIASO] - [73].[DAUS] > 0 Y [TRABAJADORes].[Activo] <> 0 Y [TRABAJADORes].[BajaMedica] = 0 Then
            '          [73].[45A]= ([45A].[Cap1] / 30) * ([73].[DVIG] + [73].[DVAC] + [73].[DIASO] - [73].[DAUS])
            'Else
            '          [73].[45A] = 0.00
            'End If

            With mCONCEPTOS
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim ConcANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim MyPeriodo As CLS_PERIODO = mPERIODO

                '*************************************
                'Paso 1
                'Declaramos las variables a emplear
                '*************************************
                Dim WDiasMes As Double
                Dim WDiasActualesMes As Double
                Dim WDiasAcumuladosMes As Double
                Dim WMontoUma As Double
                Dim WMontoExento As Double
                Dim WDiasValeCalculo As Double
                '*************************************

                .Item("45A").Total = 0
                MyTrabajador.LoadKardexBasico()
                '*************************************
                'Paso 2
                'Obtenemos los Dias del mes y los dias Trabajados
                '*************************************
                WDiasMes = DateTime.DaysInMonth(Year(MyPeriodo.FechaInicial), (Month(MyPeriodo.FechaInicial)))

                ' Current days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so 13 + 2 + 0 + 0 −
                ' 1 + 0 gives 14.
                WDiasActualesMes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                WDiasActualesMes -= .Item("DAUS").Total
                WDiasActualesMes += .Item("DIASO").Total


                WDiasAcumuladosMes = ConcANUALES.Item("DVIG").AcumuladoMensual + ConcANUALES.Item("DVAC").AcumuladoMensual + ConcANUALES.Item("SEPD").AcumuladoMensual + ConcANUALES.Item("DPEND").AcumuladoMensual
                WDiasAcumuladosMes -= ConcANUALES.Item("DAUS").AcumuladoMensual
                WDiasAcumuladosMes += ConcANUALES.Item("DIASO").AcumuladoMensual

                WDiasValeCalculo = WDiasActualesMes + WDiasAcumuladosMes

                '***************************************
                'Paso 3
                'Obtenener el valor uma para Calcular el Exento del mes
                '***************************************
                WMontoUma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is 30 days of the UMA or minimum wage, rounded to a whole unit by
                ' Math.Round, which rounds halves to the even neighbour.
                WMontoExento = WMontoUma * 30
                WMontoExento = Math.Round(WMontoExento, 0)

                '***************************************
                'Paso 4
                'Calculando e importe del vale dependiendo de las condiciones que Marcan los dias trabajados del Vale
                '***************************************
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0.0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else

                        ' Cap1 of 1200 over 30 days, times 15 current days, gives 600. With Cant
                        ' 100 the cap is 3000, so 600 stands.
                        .Item("45A").Total = ((.Item("45A").Cap1 / 30) * WDiasActualesMes)

                        If (.Item("45A").Total > WMontoExento) Then .Item("45A").Total = WMontoExento
                    End If
                Else


                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0.0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
#End Region

#Region "49Y LiquidacionCajaAhorro"
    ''' <summary>
    ''' Savings box settlement (49Y): the first non-zero captured value, otherwise the balance under
    ''' key 64 when one exists. No exempt or PGR entry is set.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "49Z LiquidacionInteresesCaja"
    ''' <summary>
    ''' Savings box interest (49Z) is taken only from a capture, in the order Cap1, Cap2, Cap3;
    ''' otherwise Total is left as it was.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")
                If .Capturado Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region

#Region "51 ISPT PROYECTADO CON SUBSIDIOS FINIQUITO"
    ''' <summary>
    ''' Computes the period income tax (51), or the resulting credit (51A), on a monthly basis.
    ''' Taxable income is PGR1 plus the PGR1 accumulated this month. Tax comes from table 113 and
    ''' the credit from table 115's fixed fee, each less what was already withheld or granted this
    ''' month. A positive difference is tax; a non-positive one is prorated by the period's days
    ''' over 30 and stored in 51A. A negative IMP1 is moved to concept 800, and captured 51 or 51A
    ''' override everything at the end.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim ConAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
                'Variable 
                Dim WISPT As Double
                Dim WLimiteInferior As Double
                Dim WCuotaFija As Double
                Dim WPorcentaje As Double
                Dim WIngresoGravable As Double
                Dim WRetencionMensual As Double

                Dim WCreditoMensual As Double
                Dim WCreditoMensual2 As Double

                Dim WTabla113 As CLS_TABLAS_IMPUESTOS
                Dim WTabla114 As CLS_TABLAS_IMPUESTOS
                Dim WTabla115 As CLS_TABLAS_IMPUESTOS

                Dim WDiasRestantes As Integer = MyPeriodo.SecuenciasMes - MyPeriodo.SecuenciaActual + 1
                ' Days used to prorate the credit: DVIG + DVAC + SEPD + DPEND.
                Dim WDiasIMP1 As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                If WDiasRestantes <= 0 Then WDiasRestantes = 1

                '20041110
                'Buscando la Tabla del Trabajador
                If (.Item("PGR1").Capturado = True) Then
                    ' A captured PGR1 replaces both the period total and the monthly accumulation,
                    ' and is written back to PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    WIngresoGravable = .Item("PGR1").Total
                Else
                    WIngresoGravable = .Item("PGR1").Total + ConAnual.Item("PGR1").AcumuladoMensual
                End If

                ' Each table lookup receives the same taxable income, including the monthly
                ' accumulation unless PGR1 was captured.
                WTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(WIngresoGravable)
                WTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(WIngresoGravable)
                WTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(WIngresoGravable)
                '-----------------------------------------------------------------------

                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    With WTabla113
                        WLimiteInferior = .LimiteInferior
                        WCuotaFija = .CuotaFija
                        WPorcentaje = .Excedente / 100
                    End With
                    ' Tax = (income − lower limit) × marginal rate + fixed fee. Income 10000,
                    ' limit 7000, rate 20 % and fee 500 give 3000 × 0.20 + 500 = 1100. With 300
                    ' already withheld this month, IMP1 is 800.
                    WRetencionMensual = ((WIngresoGravable - WLimiteInferior) * WPorcentaje) + WCuotaFija
                    .Item("IMP1").Total = WRetencionMensual - ConAnual.Item("IMP1").AcumuladoMensual
                End If

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    ' The credit is table 115's fixed fee less the credit already accumulated this
                    ' month.
                    WCreditoMensual = WTabla115.CuotaFija
                    .Item("CRED").Total = WCreditoMensual - ConAnual.Item("CRED").AcumuladoMensual
                End If

                Dim WISPTAjustado As Double = .Item("IMP1").Total - .Item("CRED").Total

                ' IMP1 800 and CRED 0 leave 800 in 51. IMP1 100 and CRED 250 give −150, which over
                ' 30 days with 15 period days becomes −75 in 51A, keeping its negative sign.
                If (WISPTAjustado > 0.0) Then
                    .Item("51").Total = WISPTAjustado
                    .Item("51A").Total = 0.0
                Else
                    .Item("51").Total = 0.0
                    WISPTAjustado = WISPTAjustado / 30
                    WISPTAjustado *= WDiasIMP1
                    .Item("51A").Total = WISPTAjustado
                End If

                ' IMP1 is negative when the IMP1 accumulated this month exceeds the monthly tax.
                ' It then goes to 800 as a positive amount and cancels both 51 and 51A, so IMP1
                ' −120 puts 120 in 800.
                If .Item("IMP1").Total < 0.0 Then
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0.0
                    .Item("51A").Total = 0.0
                End If

                ' Captures win last. If both 51 and 51A are captured, 51A is applied second and
                ' zeroes 51.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0.0
                End If
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0.0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "53 VALES_DE_DESPENSA"
    ''' <summary>
    ''' The voucher deduction (53) mirrors concept 45's Total unless captured; a negative 45 gives
    ''' zero.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Vales de Despensa segun el concepto 45
            '--------------------------------------
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1

                ElseIf .Item("45").Total < 0.0 Then
                    .Item("53").Total = 0.0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "54_DEVOLUCION_FONDO_AHORRO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,"
    ''' <summary>
    ''' Refund of the savings fund (54B), from a capture or from the two fund balances. When no 54
    ''' balance exists, Total keeps its previous value and the 54A balance is not added either,
    ''' because that addition sits inside the same check.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            'Declarar Variables
            '------------------
            Dim AcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                Else

                    If mSALDOS.Item("54") IsNot Nothing Then

                        ' The refund is both balances plus 42 once for each fund part, as in p_44
                        ' and p_44A, less what 54B already accumulated in the year. Example: 5000
                        ' + 5000 + 2 × 200 − 1000 = 9400. Saldo 54A is added only when
                        ' present.
                        .Total = mSALDOS.Item("54").Saldo + mCONCEPTOS.Item("42").Total * 2 - AcumuladoAnual
                        If mSALDOS.Item("54A") IsNot Nothing Then .Total += mSALDOS.Item("54A").Saldo
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "56_CRED_INFONAVIT"
    ''' <summary>
    ''' Computes the housing credit deduction (56) unless captured. It applies only when
    ''' Tipo_mov_infonavit is not 1 and TipoCredito is 1 to 4; other credit types leave Total
    ''' unchanged. The days to charge come from DiasCalculoInfonavit less absences since the credit
    ''' start, or from the period's day concepts. Types 1 and 4 charge a daily percentage of
    ''' SueldoIntegrado, and type 2 a monthly amount prorated by days. Type 3 charges Cant ×
    ''' ValorCredito × 2 / Dias_Bim × (days + DAUS), for example 100 × 5 × 2 / 60 × 15 = 250.
    ''' </summary>
    Function d_56_CreditoInfonavitFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim WDiasContraer As Double = 0
            Dim WSalarioIMSS As Double
            Dim Infonavit As Double
            Dim tfrdsis As Double
            Dim MesesConst As Double
            Dim WVigActual As Double
            Dim WImssActual As Double
            Dim WCVProvisional As Double
            Dim DescInfonavit As Double
            Dim PorcenInf As Double
            Dim Expresion As String
            Dim dtDescInfonavit() As DataRow
            'Contador para la tabla de descuentos de Infonavit. 21/oct/2016
            Dim WValorInfonavit As Double

            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim ConcAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' Days in the calendar month of the period start, used to prorate credit type 2.
            Dim WDias As Double = Date.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)

            With mCONCEPTOS.Item("56")
                If (.Capturado) Then

                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else : .Total = 0.0
                    End If

                Else

                    '    'Validamos que el Trabajador No Tenga Credito Infonavit
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        'Validando si el trabajador no tiene Credito Infonavit
                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                            If (mTRABAJADOR.InfonavitProporcional = True) Then

                                'ProyectoType2 = Dias Trabajador según Calculo

                                WDiasContraer = mTRABAJADOR.DiasCalculoInfonavit

                                'ProyectoTipo3 = calculo por medio de los directos

                                Expresion = "(cve146='" & MyTrabajador.Clave.Trim & "') and (fha194>='" & Format(MyTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                ' One day is removed for each F, O, P, R or S row in the global
                                ' absence table between the credit start and the period end. One
                                ' more is removed for each I, M or T row in the incapacity table
                                ' over the same span. The result is floored at zero.
                                Dim dtFALTASD() As DataRow
                                dtFALTASD = MOD_TABLAS.gdtFALTAS.Select(Expresion)
                                Dim WDiasFaltasI As Integer = dtFALTASD.Length
                                Expresion = "(CLAVE_TRABAJADOR='" & MyTrabajador.Clave.Trim & "') and (FECHA>='" & Format(MyTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                Dim dtINCAPS() As DataRow
                                dtINCAPS = MOD_TABLAS.gdtINCAPACIDADES.Select(Expresion)
                                WDiasFaltasI += dtINCAPS.Length

                                WDiasContraer -= WDiasFaltasI
                                If (WDiasContraer <= 0.0) Then WDiasContraer = 0.0
                            Else
                                ' Non-proportional credits charge the period's DVIG + DVAC + DIASC
                                ' + DPEND + SEPD days.
                                WDiasContraer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                            End If

                            'Validando si el descuento del Infonavit es por VSM o por Porcentaje
                            If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then       'Monto Initial
                                'SOLO PERIODOS ANTERIORES A 1998
                                'Metiendo Parametro para Tipo de Descuento Infonavit FEB/2012
                                'Modificacion Descuento Infonavit 21/10/2016
                                If (mTRABAJADOR.FechaOtorgamiento <= "30/1/1998") Then
                                    'Buscando los % de tipo de descuento Infonavit
                                    Dim sm_1 As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    '----Aqui era el error, dividia el salario mínimo entre 2 causando que siempre saliera la fila de 0 VSM a 3 VSM 21/10/2016
                                    PorcenInf = (mTRABAJADOR.SueldoIntegrado) / sm_1

                                    'Consulta modificada para que resulte solo una consulta verdadera por la igualdad
                                    dtDescInfonavit = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & PorcenInf & " AND Rango_superior >= " & PorcenInf)

                                    ' The ratio of salary to reference selects the row whose lower
                                    ' bound is below it and whose upper bound is at or above it;
                                    ' SueldoIntegrado 500 over Cant 100 gives 5. ValorCredito 20,
                                    ' 25 or 30 picks that column, and any other value is used
                                    ' directly. With no matching row the rate stays 0 and the
                                    ' deduction is zero. The charge is rate × SueldoIntegrado ×
                                    ' days / 100, so 20 × 500 × 15 / 100 = 1500.
                                    If dtDescInfonavit.Length > 0 Then
                                        If (mTRABAJADOR.ValorCredito = 20) Then
                                            WValorInfonavit = dtDescInfonavit(0)("20%")
                                        ElseIf (mTRABAJADOR.ValorCredito = 25) Then
                                            WValorInfonavit = dtDescInfonavit(0)("25%")
                                        ElseIf (mTRABAJADOR.ValorCredito = 30) Then
                                            WValorInfonavit = dtDescInfonavit(0)("30%")
                                        Else
                                            WValorInfonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ' Credits granted after the cut-off use ValorCredito directly
                                    ' as the percentage.
                                    WValorInfonavit = mTRABAJADOR.ValorCredito
                                End If

                                'Proyect Type 1 = Infonavit por Formula
                                .Total = ((WValorInfonavit * (mTRABAJADOR.SueldoIntegrado * WDiasContraer)) / 100)
                                'Infonavit = Salario x Dias Mes x % de  Descuento 
                                WSalarioIMSS = (mTRABAJADOR.SueldoIntegrado * WDias * (WValorInfonavit / 100))
                            ElseIf (mTRABAJADOR.TipoCredito = 2) Then         'Infonavit Segun VSM y No Fomula 
                                ' Type 2 treats ValorCredito as a monthly amount: 3000 over a
                                ' 30-day month, times 15 days, gives 1500.
                                .Total = (mTRABAJADOR.ValorCredito) / WDias * WDiasContraer
                                WSalarioIMSS = mTRABAJADOR.ValorCredito
                                WSalarioIMSS = (WSalarioIMSS / 30) * WDias
                            ElseIf (mTRABAJADOR.TipoCredito = 3) Then
                                'Descuento Infonavit por porcentaje
                                Dim Cant As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                'Como el infonavit Se descuenta en una Quincena Aqui lo dividimos entre 2, por que se toma sobre el sueldo base para contraer Infonavit
                                .Total = Cant * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (WDiasContraer + mCONCEPTOS.Item("DAUS").Total)

                                WSalarioIMSS = Cant * mTRABAJADOR.ValorCredito
                                WSalarioIMSS = (WSalarioIMSS / 30) * WDias

                            End If

                        End If

                    Else
                        ' A worker with Tipo_mov_infonavit 1 has no deduction.
                        .Total = 0.0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "58_CUOTA_SINDICAL"
    ''' <summary>
    ''' Union dues (58) are cleared first and then taken from Cap1 when captured. Otherwise they are
    ''' computed only when DVIG is non-zero. A category S worker gets the flat
    ''' gPARAMS02.CuotaSindicalMonto when that amount is non-zero and the company key is outside the
    ''' listed ones. Any company 005 worker outside branch 005 gets it regardless of category. Other
    ''' S workers pay 3 % of the daily salary per day.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ConcANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            With mCONCEPTOS


                Dim cant As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0.0
                If (.Item("58").Capturado) Then
                    .Item("58").Total = .Item("58").Cap1
                    Exit Function

                ElseIf (.Item("DVIG").Total <> 0.0) Then
                    '*************************************
                    'Regla Cuota Sindical
                    'Solo Se Calcula si el Trabajador es Sindicalizado
                    'S  Monto Mensual
                    'N  No Aplica Nada
                    '*************************************

                    'Validando el Departamento del trabajador
                    '-----------------------------------------
                    If (MyTrabajador.CategoriaFactor.Trim = "S" And (gPARAMS02.CuotaSindicalMonto <> 0.0) And (MyTrabajador.ClaveCompania.Trim <> "001" And MyTrabajador.ClaveCompania.Trim <> "002" And
                                                                              MyTrabajador.ClaveCompania.Trim <> "003" And MyTrabajador.ClaveCompania.Trim <> "004" And
                                                                              MyTrabajador.ClaveCompania.Trim <> "006" And MyTrabajador.ClaveCompania.Trim <> "012" And
                                                                              MyTrabajador.ClaveCompania.Trim <> "009")) Or
                        ((MyTrabajador.ClaveCompania.Trim = "005") And (MyTrabajador.ClaveSucursal.Trim <> "005")) Then

                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf (MyTrabajador.CategoriaFactor.Trim = "S") Then

                        Dim Dias As Double
                        ' Days are DVIG + DPEND − DAUS, so 12 + 2 − 0 = 14 at SueldoDiario 400
                        ' gives 400 × 0.03 × 14 = 168.
                        Dias = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        .Item("58").Total = MyTrabajador.SueldoDiario * 0.03 * Dias

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "58A_SEGURO_DE_VIDA_CROC"
    ''' <summary>
    ''' Life insurance deduction (58A), only for company keys 009 and 012, category S and at least
    ''' one DNOM day. Unless captured, it tops the month's accumulation up to 69. With 40 already
    ''' deducted it charges 29; at 69 or more Total is left unchanged.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Para Croc 
            With mCONCEPTOS
                Dim ConcANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (MyTrabajador.ClaveCompania.Trim = "009" Or MyTrabajador.ClaveCompania.Trim = "012") Then
                    'Validando la Categoria del trabajador
                    '------------------------------------
                    If (MyTrabajador.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                        If (.Item("58A").Capturado) Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If (ConcANUALES.Item("58A").AcumuladoMensual < 69) Then
                                .Item("58A").Total = 69 - ConcANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "58B OTROS_DESCUENTOS_CROC (ANDAMIOS Y ESCALERAS)"
    ''' <summary>
    ''' Same rule as 58A with a monthly target of 5, so 3 accumulated gives 2.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ConcANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                'Validando la Empresa
                '--------------------
                If (MyTrabajador.ClaveCompania.Trim = "009" Or MyTrabajador.ClaveCompania.Trim = "012") Then
                    'Validando la Categoria del trabajador
                    '------------------------------------
                    If (MyTrabajador.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1.0) Then


                        If (.Item("58B").Capturado) Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If (ConcANUALES.Item("58B").AcumuladoMensual < 5) Then
                                .Item("58B").Total = 5 - ConcANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "66_SEGURO VIVIENDA"
    ''' <summary>
    ''' Housing insurance (66) applies only while concept 56 has a non-zero Total, so it must run
    ''' after d_56_CreditoInfonavitFIN. A capture takes the first non-zero of Cap1, Cap2, Cap3 and
    ''' returns at once. Otherwise the deduction tops the bimonthly accumulation up to
    ''' gPARAMS02.PolizaSeguroInfonavit. A policy of 15 with 10 accumulated gives 5, and 15 or more
    ''' gives 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            'Inicio
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim concANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            With mCONCEPTOS
                If .Item("56").Total <> 0.0 Then
                    If .Item("66").Capturado Then
                        'Prirodad Adelanto de Sueldo del Bim
                        If (.Item("66").Cap1 <> 0.0) Then .Item("66").Total = .Item("66").Cap1 : Exit Function
                        If (.Item("66").Cap2 <> 0.0) Then .Item("66").Total = .Item("66").Cap2 : Exit Function
                        If (.Item("66").Cap3 <> 0.0) Then .Item("66").Total = .Item("66").Cap3 : Exit Function
                        .Item("66").Total = .Item("66").Cap1 : Exit Function
                    Else
                        'No capturado por que propio trabajador 
                        If concANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - concANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0.0
                        End If
                    End If
                Else
                    .Item("66").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "99_SOBRE GIRO"
    ''' <summary>
    ''' Overdraft deduction (99) is taken only from a captured Cap1; otherwise Total is left as it
    ''' was.
    ''' </summary>
    Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim MyPeriodo As CLS_PERIODO = mPERIODO

                '*************************************
                'Regla (Descuento Sobre Giro)
                'Valor Capturado
                '*************************************
                If (.Item("99").Capturado) Then .Item("99").Total = .Item("99").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Calculo de Check Concepto FIN"
#Region "c_DNOM_DiasDeNominaFIN"
    ''' <summary>
    ''' Sets payroll days (DNOM). A DNOM capture also overwrites DVIG, and a DVIG capture is copied
    ''' to DNOM. With PagoVigencia SI, DNOM is DiasTrabajados − DVAC + SEPD. Otherwise it is
    ''' DiasTrabajados + SEPD − DVAC − DIASC, floored at zero, then reduced by DAUS recomputed as
    ''' the sum of the eight absence concepts. For example, 15 + 0 − 2 − 0 = 13, less 3 absence
    ''' days, gives 10. A final floor keeps DNOM at zero or above.
    ''' </summary>
    Function c_DNOM_DiasDeNominaFIN(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MyTrabajdor As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim WVac As Double = 0
            Dim WAus As Double = 0
            Dim WNom As Double = 0
            With mCONCEPTOS

                'Si se capturaron los dias efectivamente trabajados
                '--------------------------------------------------
                If (.Item("DNOM").Capturado) Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    'Punto1 
                    If (.Item("DVIG").Capturado) Then
                        .Item("DNOM").Total = .Item("DVIG").Total

                    ElseIf (gPARAMS02.PagoVigencia = "SI") Then
                        'Obtener los dias trabajados por la condicion
                        '--------------------------------------------
                        .Item("DNOM").Total = MyTrabajdor.DiasTrabajados - .Item("DVAC").Total
                        WNom = .Item("DNOM").Total
                        ' WVac and WAus are still zero here, so this line only adds SEPD to the
                        ' previous value.
                        .Item("DNOM").Total = WNom - (WVac + WAus) + .Item("SEPD").Total
                    Else
                        'Obtener los dias trabajados
                        '----------------------------
                        WNom = MyTrabajdor.DiasTrabajados + .Item("SEPD").Total
                        WVac = .Item("DVAC").Total + .Item("DIASC").Total
                        WAus = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DNOM").Total = WNom - WVac
                        If .Item("DNOM").Total < 0.0 Then .Item("DNOM").Total = 0.0
                        ' Each absence Total is copied into its Cap1, so DAUS.Cap1 and any later
                        ' reader of Cap1 see the same counts.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        .Item("DAUS").Cap1 = (.Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 +
                                              .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1)
                        .Item("DAUS").Total = (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total +
                                               .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total)
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total


                    End If
                End If
                If .Item("DNOM").Total < 0.0 Then .Item("DNOM").Total = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DVIG_DiasTrabajadosFIN"

    ''' <summary>
    ''' Sets worked days (DVIG) as DiasTrabajados less the paid non-working days DVAC, DIASC, DPXP,
    ''' DMAT and DDEF. 15 days with 2 vacation days and 1 marriage day give 12. Unpaid absences are
    ''' not subtracted here.
    ''' </summary>
    Function c_DVIG_DiasTrabajadosFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '3. Obtener los dias efectivos
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim DiasVaca1 As Double = 0
            Dim WAusen As Double = 0
            With mCONCEPTOS
                '1. Validando si el DVIG esta capturado
                If (.Item("DVIG").Capturado) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    DiasVaca1 = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total
                    WAusen = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DVIG").Total = MyTrabajador.DiasTrabajados - DiasVaca1
                    'Si no se Paga la Vigencia del Trabajador y No es Quincena
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        ' With PagoVigencia NO, a period category starting with Q and 15 or more
                        ' absence days (DIASF + DIASO + DIASP + DIASR + DIASS) sets DVIG to 15
                        ' outright.
                        If (Mid(MyPeriodo.Categoria, 1, 1) = "Q" And WAusen >= 15) Then
                            .Item("DVIG").Total = 15
                        End If
                    End If
                    If (.Item("DVIG").Total < 0.0) Then .Item("DVIG").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DINCAP_DiasIncapacidadEGFIN"
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim WDiasIncap As Integer = 0
                Dim WDiasNoIncap As Integer = 0

                Dim Acumulador As Integer = 0

                If (.Item("DINCAP").Capturado) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    'Obteniendo los Dias de Incapacidad del Periodo
                    '**********************************************
                    Dim WFechaCorteInicial As DateTime
                    Dim WFechaCorteFinal As DateTime

                    ' A cut type of A uses the period's cut dates; anything else uses the period's
                    ' own start and end. A last movement date inside the window moves the start to
                    ' that date, so days before it are not counted.
                    If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                        WFechaCorteInicial = MyPeriodo.FechaCorteInicial
                        WFechaCorteFinal = MyPeriodo.FechaCorteFinal
                    Else
                        WFechaCorteInicial = MyPeriodo.FechaInicial
                        WFechaCorteFinal = MyPeriodo.FechaFinal
                    End If

                    If (MyTrabajador.FechaUltimoMov >= WFechaCorteInicial And MyTrabajador.FechaUltimoMov <= WFechaCorteFinal) Then WFechaCorteInicial = MyTrabajador.FechaUltimoMov
                    'Validando Faltas  I  -- Incapacidad
                    '--------------------------------------------------
                    Dim rowAusentismo() As DataRow
                    Dim dtAusentismos As DataTable
                    Dim Expresion As String

                    ' Each matching row counts as one day; without an absence table the count
                    ' stays zero.
                    dtAusentismos = MyTrabajador.GetAusentismos
                    If Not (dtAusentismos Is Nothing) Then
                        Expresion = "(fecha_ausentismo>=#" & Format(WFechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(WFechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        rowAusentismo = dtAusentismos.Select(Expresion)
                        Acumulador = rowAusentismo.Length
                    End If
                    '--------------------------------------------------

                    .Item("DINCAP").Total = Acumulador

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIASM_DiasIncapacidadMaternidadFIN"
    ''' <summary>
    ''' Counts maternity incapacity days (DIASM) from the global incapacity table with
    ''' classification M, only when PagoVigencia is NO. Otherwise an uncaptured DIASM keeps its
    ''' previous value. The window follows the same cut rules as DINCAP. For payroll type key 1 the
    ''' count is capped at 6, so 9 rows give 6.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim WDiasIncap As Integer = 0
                Dim WDiasNoIncap As Integer = 0

                If (.Item("DIASM").Capturado) Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    'Obteniendo los Dias de Incapacidad del Periodo
                    '**********************************************
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim Expresion As String
                        Dim dtDatosT() As DataRow
                        Dim WFechaCorteInicial As DateTime
                        Dim WFechaCorteFinal As DateTime

                        If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                            WFechaCorteInicial = MyPeriodo.FechaCorteInicial
                            WFechaCorteFinal = MyPeriodo.FechaCorteFinal
                        Else
                            WFechaCorteInicial = MyPeriodo.FechaInicial
                            WFechaCorteFinal = MyPeriodo.FechaFinal
                        End If

                        If (MyTrabajador.FechaUltimoMov >= WFechaCorteInicial And MyTrabajador.FechaUltimoMov <= WFechaCorteFinal) Then WFechaCorteInicial = MyTrabajador.FechaUltimoMov

                        Expresion = "(CLAVE_TRABAJADOR='" & MyTrabajador.Clave.Trim & "') and (FECHA>='" & Format(WFechaCorteInicial, "dd/MM/yyyy") &
                                    "' and FECHA<='" & Format(WFechaCorteFinal, "dd/MM/yyyy") & "') and (clasificacion ='M')"

                        dtDatosT = MOD_TABLAS.gdtINCAPACIDADES.Select(Expresion)
                        WDiasIncap = dtDatosT.Length

                        If (MyTrabajador.ClaveTipoNomina.Trim = "1") And (WDiasIncap > 6) Then WDiasIncap = 6
                        .Item("DIASM").Cap1 = WDiasIncap
                        .Item("DIASM").Total = WDiasIncap
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIAST_DiasIncapacidadRTFIN"
    ''' <summary>
    ''' Same as the maternity count, using classification T for work-risk incapacities, with the
    ''' same cap of 6 for payroll type key 1.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim WDiasIncap As Integer = 0
                Dim WDiasNoIncap As Integer = 0

                If (.Item("DIAST").Capturado) Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    'Obteniendo los Dias de Incapacidad del Periodo
                    '**********************************************
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim Expresion As String
                        Dim dtDatosT() As DataRow
                        Dim WFechaCorteInicial As DateTime
                        Dim WFechaCorteFinal As DateTime

                        If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                            WFechaCorteInicial = MyPeriodo.FechaCorteInicial
                            WFechaCorteFinal = MyPeriodo.FechaCorteFinal
                        Else
                            WFechaCorteInicial = MyPeriodo.FechaInicial
                            WFechaCorteFinal = MyPeriodo.FechaFinal
                        End If

                        If (MyTrabajador.FechaUltimoMov >= WFechaCorteInicial And MyTrabajador.FechaUltimoMov <= WFechaCorteFinal) Then WFechaCorteInicial = MyTrabajador.FechaUltimoMov

                        Expresion = "(CLAVE_TRABAJADOR='" & MyTrabajador.Clave.Trim & "') and (FECHA>='" & Format(WFechaCorteInicial, "dd/MM/yyyy") &
                                    "' and FECHA<='" & Format(WFechaCorteFinal, "dd/MM/yyyy") & "') and (clasificacion ='T')"

                        dtDatosT = MOD_TABLAS.gdtINCAPACIDADES.Select(Expresion)
                        WDiasIncap = dtDatosT.Length

                        If (MyTrabajador.ClaveTipoNomina.Trim = "1") And (WDiasIncap > 6) Then WDiasIncap = 6
                        .Item("DIAST").Cap1 = WDiasIncap
                        .Item("DIAST").Total = WDiasIncap
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIASF_DiasFaltaInjustificada_FIN"
    ''' <summary>
    ''' Counts unjustified absences (DIASF) as type F rows in the global absence table within the
    ''' window, only when PagoVigencia is NO. The window uses TipoCorteAusentismo rather than the
    ''' incapacity setting. Payroll type key 1 is capped at 6, and Cap1 mirrors the count.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim WDiasFaltasI As Integer = 0
                Dim WDiasFaltasNoI As Integer = 0

                If (.Item("DIASF").Capturado) Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    'Obteniendo los Dias de Faltas Inj del Periodo
                    '********************************************
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim WFechaCorteInicial As DateTime
                        Dim WFechaCorteFinal As DateTime

                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            WFechaCorteInicial = MyPeriodo.FechaCorteInicial
                            WFechaCorteFinal = MyPeriodo.FechaCorteFinal
                        Else
                            WFechaCorteInicial = MyPeriodo.FechaInicial
                            WFechaCorteFinal = MyPeriodo.FechaFinal
                        End If

                        If (MyTrabajador.FechaUltimoMov >= WFechaCorteInicial And MyTrabajador.FechaUltimoMov <= WFechaCorteFinal) Then WFechaCorteInicial = MyTrabajador.FechaUltimoMov
                        'Validando Faltas F Injustificada
                        '--------------------------------------------------
                        Dim Expresion As String
                        Dim dtDatosF() As DataRow
                        Expresion = "(cve146='" & MyTrabajador.Clave.Trim & "') and (fha194>='" & Format(WFechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(WFechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                        dtDatosF = MOD_TABLAS.gdtFALTAS.Select(Expresion)
                        WDiasFaltasI = dtDatosF.Length

                        If (MyTrabajador.ClaveTipoNomina.Trim = "1") And (WDiasFaltasI > 6) Then WDiasFaltasI = 6
                        .Item("DIASF").Cap1 = WDiasFaltasI
                        .Item("DIASF").Total = WDiasFaltasI
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_DVIG_DiasTrabajados_FIN"
    ''' <summary>
    ''' Alternative worked-days routine, in which a non-zero Cap1 counts as a capture even without
    ''' the flag. With PagoConfianza on, one case is limited to 15 − DVAC: a non-SA worker in a
    ''' month-end period with at least 15 period days and more than 15 worked days. For example, 16
    ''' worked days and 2 vacation days give 13. In every other case DVIG is DiasTrabajados − DVAC,
    ''' floored at zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '3. Obtener los dias efectivos
            Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim aux As Integer = 0

            With mCONCEPTOS
                '1. Validando si el DVIG esta capturado
                If (.Item("DVIG").Cap1 <> 0.0 Or .Item("DVIG").Capturado) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    'Si no se Paga la Vigencia del Trabajador y No es Quincena
                    If (gPARAMS02.PagoConfianza = True) Then
                        'Si el Trabajador es un trabajador eventual (SA) se le paga durante todo el mes
                        '-----------------------------------------------------------------------------
                        If (MyTrabajador.TipoTrabajador.Trim <> "SA" And MyPeriodo.IsMesFin = True) Then
                            If (MyPeriodo.Dias >= 15 And MyTrabajador.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = MyTrabajador.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = MyTrabajador.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = MyTrabajador.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If
                If (.Item("DVIG").Total < 0.0) Then .Item("DVIG").Total = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DAUS_DiasAusentismos_FIN"
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the period's cut dates into DAUS,
    ''' and subtracts them from DVIG with a floor of zero. DVIG 15 with 3 absences becomes 12.
    ''' Because the subtraction is applied to the current DVIG, running this twice removes the
    ''' absences twice. Without an absence table the count is zero.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                '4. Validando los dias de Ausentismo
                '-----------------------------------
                '4.2  (DAUS) --------------------------
                Dim MyTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim MyPeriodo As CLS_PERIODO = mPERIODO
                Dim dtAusentismos As DataTable
                Dim rowAusentismo() As DataRow
                Dim Expresion As String
                Dim Acumulador As Integer

                'Obteniendo el corte de Imss de la empresa
                Dim WFechaCorteInicial As DateTime
                Dim WFechaCorteFinal As DateTime
                Dim WMes As Integer = MyPeriodo.FechaCorteFinal.Month.ToString - 1
                Dim WAño As Integer = MyPeriodo.FechaCorteFinal.Year.ToString

                If WMes <= 0 Then
                    WMes = 12
                    WAño = WAño - 1
                End If

                WFechaCorteInicial = "23/" & WMes & "/" & WAño
                WFechaCorteFinal = "22/" & MyPeriodo.FechaCorteFinal.Month.ToString & "/" & MyPeriodo.FechaCorteFinal.Year.ToString

                dtAusentismos = MyTrabajador.GetAusentismos
                If Not (dtAusentismos Is Nothing) Then
                    Expresion = "(fecha_ausentismo>=#" & Format(MyPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(MyPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    rowAusentismo = dtAusentismos.Select(Expresion)
                    Acumulador = rowAusentismo.Length
                End If
                '--------------------------------------------------
                'Procedemos a calcular los Dias
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = Acumulador
                .Item("DVIG").Total -= .Item("DAUS").Total
                'Validando una proteccion para la asignacion de Dias de Vigencia
                If (.Item("DVIG").Total < 0.0) Then .Item("DVIG").Total = 0.0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
#End Region
#End Region

#Region "Concepto Check"
    ''' <summary>
    ''' Net pay (TOTA) is PERC − DEDU rounded to whole units. The rounding difference goes to REDO
    ''' and is added to DEDU, so that PERC − DEDU equals the rounded net. 5432.60 becomes 5433 with
    ''' REDO −0.40. Math.Round rounds halves to the even neighbour, so 5432.50 gives 5432.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim WTotNP As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim WRedonDes As Double = .Item("TOTA").Total - WTotNP
                WRedonDes = Math.Round(WRedonDes, 2)
                .Item("REDO").Total = WRedonDes
                .Item("TOTA").Total = WTotNP
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_EXENTOS_INDEMNIZACION_"
    ''' <summary>
    ''' Delegates the indemnity exemption to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. In the
    ''' settlement sequence it runs after 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Day and absence counts come first
    ''' because DVIG, DNOM and the amounts read them. Perceptions follow, then the PERC, exempt and
    ''' PGR1 totals, then tax, deductions, provisions and the final PERC, DEDU and CHEQ. The pairs
    ''' 20A before 21, 40B before 41C, 42 before 44 and 44A, and 56 before 66 all depend on this
    ''' order. LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones; several inherited routines
    ''' receive the literal F.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try
            'INI43 Descuentos automáticos y calculados


            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The individual absence and leave counts are filled first so the day totals computed
            ' later can read them.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DVIG comes before DNOM because DNOM copies a captured DVIG and subtracts the absence
            ' totals set above.
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day concept is computed only for periods whose category is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The salary and the 02 family of concepts run only after the day counts are set.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '18. Prima Dominical
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Proporcional Vacaciones y Prima
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' p_20A_VacacionesProporcion has just set DVAC, and possibly 21.Cap1 and its capture
            ' flag, which decide the prima vacacional path here.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'INI53
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'UBIDisposicion
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '30.AGUI--- AGUINALDO PROPORCIONAL
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            'Antes de Gratificacion Especial
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The indemnity concepts are completed before c_EXENTOS_INDEMNIZACION_ works out their
            ' exemption.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'PREMIO ASISTENCIA

            'Primero se calcula el premio a*****************************

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C copies its amount into 40B after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already
            ' added 40B to PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is set here, before the fund settlements that add its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'INI47

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '44
            '*************************************************************
            'Este no lo Detectamos en Ingresos pero lo dejamos para preparacion futura
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' 44A adds to EX44 after 44 has assigned it.
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'INI48
            '45
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ',46 SUBSIDIO
            '* VA AQUI SUBSIDIO DE INCAPACIDAD
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'No depende la 57 de la 49 Si la 49 se hace manual
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Perceptions are summed into PERC and into the exempt and taxable totals before tax,
            ' because the settlement tax routine reads PGR1.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' LiqPrestamos reaches only this call.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Values 1 and 3 both use the settlement tax routine, 2 uses the inherited
            ' d_51_ISPT_Proyecta, and any other value computes no tax here.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    'Proyectar el Subsidio Creditado Mensual
                    'ordinario nov13
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    'Proyectar El Subsidio Mensual (Base al Ultimo mes ) Salario Nominal /Periodo/Trabajador
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '26/09/2011
            'Si el trabajador tiene mas de un mes sin descuento de infonavit
            If (mCONCEPTOS.Item("DVIG").Total > 0.0) Then d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Cuota sindical

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            '59. Deducci蚤 Comedor
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Descuento por anticipo de sueldo, descuento por aportadcion voluntaria ND'no entra Export
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 66 is evaluated only with DVIG above zero, and after 56, whose Total it checks.
            If (mCONCEPTOS.Item("DVIG").Total > 0.0) Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '84. PROVISION IMSS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '85. AGUINALDO
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '86. Percepcion Vacaciones
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '87. Ahorro Retiro
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '88. PROVISION PRIMA VACACIONAL
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are summed again after deductions and provisions so that the final
            ' figures include them; PERC was first summed before tax.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception escaping a called routine ends the sequence at that point. The routines
            ' defined in this class catch their own exceptions, so those do not reach this
            ' handler.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
