' Computes one worker's settlement run by writing the Total, Exento, Gravado and Cap fields of
' concept entries, keyed by code strings, in a shared CLS_COLLECTION_CONCEPTOS.
' ProcesarCalculoFiniquito drives it: day counts come first, then perception amounts, then
' aggregate totals, deductions, the delegated ISR step and provisions, mixing the methods here
' with calls defined elsewhere. The methods communicate mainly through that collection: one writes
' a code's Total or Cap and a later one reads it, so p_20A seeds 21 before p_21 runs, p_45 fills
' 45 before d_53 copies it, and many perception methods add their Gravado part into PGR1. Many
' methods branch on Capturado, taking Cap1, Cap2 or Cap3 instead of a formula, and read limits and
' switches from gPARAMS02. Every method in this class catches its own exceptions and shows them in
' a MessageBox, so a failing step stops where it failed and the sequence moves on to the next
' step.
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.PERIODOS.CLS_PERIODO_TIPO
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO
Imports System.Math

Public Class ZENNOVEX_CUN2_fin
    Inherits ZENNOVEX_CUN2

    Private OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 from the daily salary. For 10, 17 and 18 it splits Total
    ''' into Exento and Gravado, and all three draw on one exempt limit, so the running order 10,
    ''' 17, 18 decides which concept gets exemption first. Gravado parts are added into PGR1. The
    ''' overtime collection parameter is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADOR = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO
                Dim dias As Integer
                ' Resetting 10, 11 and EX10 first matters because later comparisons read EX10 and
                ' the branches below add into PGR1. The entries for 17 and 18 and their EX entries
                ' are not reset here.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The dias multiplier comes from item 10's Cap1 alone and is reused for 17 and 18.
                ' A Cap1 of 6 gives 1, and a Cap1 of 9 or more gives 2, which doubles the exempt
                ' limit.
                dias = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Exactly one of Cap1 or Cap2 must be nonzero. If both are set, or both are
                    ' zero, Total stays at the 0 written above. Example: SueldoDiario 400 and Cap1
                    ' 3 give 400/8*2*3 = 300, while Cap1 0 with Cap2 750 takes 750 as the amount.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = tr.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    ElseIf .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exento_UMA picks the daily base. Five of those bases per dias unit form the
                    ' exempt limit shared by 10, 17 and 18. Example: a base of 100 with dias 2
                    ' gives a limit of 1000.
                    Dim UMA As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exenta As Double = (UMA * 5) * dias

                    ' When the daily salary is at or below SalarioMinimoDf, the whole Total is
                    ' Exento, Gravado is 0 and nothing reaches PGR1, whatever the limit is.
                    If tr.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    ' Half of the amount is exempt as long as that half fits the limit. Example:
                    ' limit 500 and Total 800: half is 400, which is at most 500, so EX10, Exento
                    ' and Gravado are each 400 and PGR1 grows by 400.
                    ElseIf .Item("10").Total / 2 <= Exenta Then 'EXENTO 50%
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else 'EXENTO
                        ' Here half the amount exceeds the limit, so only the limit is exempt.
                        ' Example: limit 500 and Total 1400: half is 700, which is over 500, so
                        ' Exento is 500 and Gravado and the PGR1 increase are each 900.
                        .Item("EX10").Total = Exenta
                        .Item("PGR1").Total += .Item("10").Total - Exenta
                        .Item("10").Exento = Exenta
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    End If

                End If


                If .Item("11").Capturado Then
                    ' Concept 11 has no exempt part. Cap1 is priced at three times one eighth of
                    ' the daily salary, and all of it is added to PGR1. Example: salary 400 and
                    ' Cap1 2 give 400/8*3*2 = 300.
                    .Item("11").Total = tr.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                If .Item("17").Capturado Then
                    ' 17 prices Cap1 at twice the full daily salary, or takes Cap2 as a fixed
                    ' amount, under the same one-of-two rule as item 10. Example: salary 400 and
                    ' Cap1 1 give 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = tr.SueldoDiario * 2 * .Item("17").Cap1
                    ElseIf .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim UMA As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exenta As Double = (UMA * 5) * dias

                    If tr.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ' The test adds the EX10 already granted, so 17 only gets what 10 left of the
                    ' limit. Example: limit 500, EX10 400 and a 17 Total of 600: 300 + 400 = 700,
                    ' which is over 500, so the else branch applies.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= Exenta Then 'EXENTO 50%
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else 'EXENTO
                        ' The else branch gives 17 only the remaining limit. Continuing the
                        ' example, EX17 = 500 - 400 = 100, Exento is 100, and Gravado and the PGR1
                        ' increase are each 500.
                        .Item("EX17").Total = Exenta - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = Exenta - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If

                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = tr.SueldoDiario * 2 * .Item("18").Cap1
                    ElseIf .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim UMA As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exenta As Double = (UMA * 5) * dias

                    If tr.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    ' 18 is tested against the limit after subtracting both EX10 and EX17. The
                    ' same half-exempt rule applies while the sum still fits the limit.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Exenta Then 'EXENTO 50%
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else 'EXENTO
                        ' Whatever limit 10 and 17 left becomes EX18. When 17 already took the
                        ' rest of the limit, EX18 is 0 and all of 18 is Gravado and added to PGR1.
                        .Item("EX18").Total = Exenta - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = Exenta - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End If

                End If

            End With


        Catch ex As Exception
            ' An exception anywhere above shows its message, and the concepts after the failing
            ' line in this method keep the values they had.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 19 as a day count × SueldoDiario × PrimaDominical, with an exempt part of at most
    ''' one daily base per day. Cap2 is priced directly. Cap1 is priced only after the worker passes
    ''' the exclusion lists and the Descanso check, and a failed check clears Capturado so the entry
    ''' is skipped.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO
                Dim dato As Double

                ' The method leaves at once when 19 has no Cap values and is not captured. A
                ' captured entry with both Caps at zero passes this test but matches neither
                ' branch below, so it stays untouched.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                    Exit Function
                End If


                ' Cap2 takes priority over Cap1 and skips every exclusion check that the Cap1
                ' branch applies.
                If .Item("19").Cap2 <> 0 Then
                    .Item("19").Total = .Item("19").Cap2 * tr.SueldoDiario * gPARAMS02.PrimaDominical
                    'parte exenta
                    dato = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Example: Cap2 2, salary 500 and PrimaDominical 0.25 give a Total of 250.
                    ' With a base of 100 the cap is 200, so Exento is 200, Gravado is 50 and PGR1
                    ' grows by 50. A Total of 150 would be wholly Exento.
                    If .Item("19").Total > dato * .Item("19").Cap2 Then
                        .Item("EX19").Total = dato * .Item("19").Cap2
                        .Item("PGR1").Total += .Item("19").Total - (dato * .Item("19").Cap2)
                        .Item("19").Exento = (dato * .Item("19").Cap2)
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                    End If

                ElseIf .Item("19").Cap1 <> 0 Then
                    ' InStr returns the position of the worker's value inside the parameter list,
                    ' so any nonzero position counts as a match. Matching is by substring, so a
                    ' short code contained in a longer listed code also matches. A match clears
                    ' Capturado and exits with Total unchanged.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, tr.TipoTrabajador.Trim) Then
                        .Item("19").Capturado = False
                        Exit Function

                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, tr.ClaveDepartamento.Trim) Then
                        .Item("19").Capturado = False
                        Exit Function

                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, tr.ClavePuesto.Trim) Then
                        .Item("19").Capturado = False
                        Exit Function

                    ElseIf tr.Descanso1.Trim = "DOMINGO" Or tr.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function

                    Else
                        .Item("19").Total = .Item("19").Cap1 * tr.SueldoDiario * gPARAMS02.PrimaDominical
                        'parte exenta
                        dato = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' This is the same exempt rule as the Cap2 path. Example: Cap1 3 and a
                        ' base of 100 cap Exento at 300. A Total of 375 gives Exento 300 and
                        ' Gravado 75, and the 75 is added to PGR1.
                        If .Item("19").Total > dato * .Item("19").Cap1 Then
                            .Item("EX19").Total = dato * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (dato * .Item("19").Cap1)
                            .Item("19").Exento = (dato * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets 20A's Total and its Cap1 day count, mirrors Cap1 into DVAC, and seeds concept 21 with
    ''' the same days. p_21_PRIMA_VACACIONAL_FIN_ runs after this in ProcesarCalculoFiniquito, so
    ''' the seeding routes it to its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)


        Dim tr As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                Dim dias As Integer
                Dim aniversario As Date

                ' A captured 20A is Cap1 days at the daily salary, or the Cap2 amount when Cap1 is
                ' 0. Either way it is fully Gravado and wholly added to PGR1.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * tr.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else

                    ' Any clave other than F09 gets the pro-rata calculation from the last
                    ' anniversary. F09 reads a day factor from the table that FactoresDiferentes
                    ' returns.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'El primer año 
                        '7/365=1.95 por 46 dias=89.7 
                        mCONCEPTOS.Item("21").Cap1 = 0
                        ' Clearing 21's Cap1 and Capturado here means the block at the end of this
                        ' method copies the new day count into 21, unless 21's Cap3 is nonzero.
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim CapSaldo As Double = 0
                        Dim CapTotal As Double
                        Dim CapProporcional As Double
                        Dim Total As Double
                        Dim VacVac As Double

                        'Calculo Proporcional 
                        'Fecha de Ingreso  'Aniversario
                        aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the baja date falls before the returned anniversary, the anniversary
                        ' moves back one year, so the count runs from the anniversary that
                        ' precedes the baja.
                        If mFINIQUITO.FechaBaja < aniversario Then
                            aniversario = DateAdd(DateInterval.Year, -1, aniversario)
                        End If

                        'la fecha de baja - el ultimo aniversario
                        dias = CInt(DateDiff(DateInterval.Day, aniversario, mFINIQUITO.FechaBaja) + 1)
                        ' Entitled days accrue at PrestacionVacaciones/365 per day, starting from
                        ' a zero CapSaldo. Example: 12 days of prestación and 73 days give
                        ' 12/365*73 = 2.4 days, and with SueldoDiario 500 the Total is 1200.
                        CapProporcional = tr.PrestacionVacaciones / 365
                        CapTotal = CapSaldo

                        CapTotal += CapProporcional * dias
                        Total = CapTotal * tr.SueldoDiario
                        VacVac = (Total + .Item("20A").Total) * (tr.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count, which DVAC and 21 pick up below.
                        ' The whole Total is added to PGR1 and is Gravado.
                        .Item("20A").Cap1 = CapTotal
                        .Item("20A").Total = Total
                        .Item("PGR1").Total += Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim dtDifer As System.Data.DataTable
                        Dim dRowDiferenciales As System.Data.DataRow
                        Dim AntDif As Integer

                        'Calculo Proporcional y factores diferenciales para indenizacion
                        'Fecha de Ingreso  'Aniversario

                        AntDif = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                        ' CInt rounds to the nearest whole year, with ties to even, instead of
                        ' truncating, so the Truncate on the next line keeps the same value. 547
                        ' days give 1 year, 548 days give 2, and a result of 0 is raised to 1.
                        AntDif = CInt(AntDif / 365)
                        AntDif = Convert.ToInt32(Decimal.Truncate(AntDif))
                        AntDif = IIf(AntDif <= 0, 1, AntDif)

                        Dim VacVac As Double = 0
                        ' The factor lookup takes company, the fixed arguments and the seniority
                        ' in years. Only the first row's VACACIONES_DIF is used, and a DBNull
                        ' gives 0. A Nothing table leaves VacVac at 0, while a table with no rows
                        ' throws at Rows(0) and ends in the Catch.
                        dtDifer = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AntDif)
                        If Not dtDifer Is Nothing Then
                            dRowDiferenciales = dtDifer.Rows(0)
                            VacVac = IIf(Not IsDBNull(dRowDiferenciales("VACACIONES_DIF")), dRowDiferenciales("VACACIONES_DIF"), 0)
                        End If

                        ' F09 sets Cap1 to the factor's days and prices them at the daily salary,
                        ' with no exempt part.
                        .Item("20A").Cap1 = VacVac
                        .Item("20A").Total = VacVac * tr.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If


                ' DVAC receives the vacation days from whichever branch ran. Later readers such as
                ' p_45A_ComplementoVales_FIN_ see this value, not the one the day-count phase
                ' produced.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' 21 is seeded only when its Cap3 is 0, its Cap1 is 0 and it is not captured; the
                ' Capturado test appears in both conditions. Setting Capturado to True sends
                ' p_21_PRIMA_VACACIONAL_FIN_ to its captured routine with Cap1 equal to 20A's
                ' days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Prices a stored vacation balance. Cap1 holds the balance, Cap2 and Cap3 the PRESTACION and
    ''' DURACION values read with it, and Total is the balance × SueldoDiario, fully Gravado.
    ''' Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO
                Dim fq As CLS_FINIQUITO = mFINIQUITO
                Dim rowVacS() As System.Data.DataRow
                Dim vSaldo As Integer = 0, vPresta As Integer = 0, vDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' CInt rounds a fractional captured Cap1 to a whole number. On this path
                    ' vPresta and vDuracion stay 0, so the assignments after the If write 0 into
                    ' Cap2 and Cap3.
                    vSaldo = CInt(.Item("20B").Cap1)
                Else
                    If fq.PagaVac = "SI" Then
                        ' Single quotes in the clave are doubled so the DataTable.Select
                        ' expression stays well formed. Only the first matching row is used, and
                        ' when nothing matches, or PagaVac is not SI, all three values stay 0.
                        rowVacS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(fq.ClaveTrabajador, "'", "''") & "'")
                        If rowVacS.Length > 0 Then
                            vSaldo = rowVacS(0)("SALDO")
                            vPresta = rowVacS(0)("PRESTACION")
                            vDuracion = rowVacS(0)("DURACION")
                            .Item("20B").Cap1 = vSaldo
                            .Item("20B").Cap2 = vPresta
                            .Item("20B").Cap3 = vDuracion
                        End If
                    End If
                End If
                ' These assignments run on every path: they repeat the values set inside the
                ' lookup and set all three Caps to 0 when no balance was found.
                .Item("20B").Cap1 = vSaldo
                .Item("20B").Cap2 = vPresta
                .Item("20B").Cap3 = vDuracion

                ' Example: a balance of 6 and SueldoDiario 450 give 2700, all of it Gravado.
                .Item("20B").Total = vSaldo * tr.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Picks one of two routines for 21: the captured routine when Capturado is set or Cap3 is
    ''' nonzero, otherwise the proportional one. p_20A_VacacionesProporcion runs before this and may
    ''' already have marked 21 as captured.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO
                Dim ban As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    'capturado por cap2 o cap3
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(tr, pe, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(tr, pe, mCONCEPTOS, mCONCEPTOSANUALES)
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes 30 from captured values, from a pro-rata of PrestacionAguinaldo over the days
    ''' worked in the baja year, or from an F09 factor. It then splits 30 into Exento and Gravado
    ''' against 30 daily bases minus what EX30 has already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim tr As CLS_TRABAJADOR = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO
                ' This is the start of the calendar year of the termination date.
                Dim fecsueldo As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1) 'fechaInicio
                Dim S_dias As Integer
                Dim DiasProporcion As Integer
                Dim AguinaldoProp As Double
                Dim AguinaldoPro As Double
                Dim tabladaus As System.Data.DataTable
                Dim dRowDiasConsultados As System.Data.DataRow()
                Dim condicion As String
                Dim dias As Integer

                ' A captured entry takes Cap1 as an amount, not as days, then Cap2; with both at
                ' zero the Total is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        'DEDUCE DIAS DE BAJA
                        '####################################################################################################
                        If fecsueldo < mFINIQUITO.FechaIngreso Then fecsueldo = mFINIQUITO.FechaIngreso
                        ' Absences of types F, P, X and S inside the window reduce the counted
                        ' days. The window starts at the date above, or at the ingreso date when
                        ' that is later. With no absence table, dias stays 0.
                        tabladaus = mTRABAJADOR.GetAusentismos()
                        If Not tabladaus Is Nothing Then
                            ' The filter uses # date literals in month/day/year order, the order
                            ' that DataTable.Select expressions read them in.
                            condicion = "(fecha_ausentismo>=#" & Format(fecsueldo, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                        "(tipo_ausentismo IN ('F','P','X','S'))"
                            dRowDiasConsultados = tabladaus.Select(condicion)
                            dias = dRowDiasConsultados.Length
                        End If
                        '####################################################################################################


                        DiasProporcion = CInt(DateDiff(DateInterval.Day, fecsueldo, mFINIQUITO.FechaBaja) + 1)
                        ' Inclusive days minus absences. Example: a window of 150 days with 4
                        ' absences leaves 146.
                        DiasProporcion = DiasProporcion - dias

                        ' Example: PrestacionAguinaldo 15 and 146 days give 15/365*146 = 6 days in
                        ' Cap1. With SueldoDiario 400, Total is 2400. Cap3 records the 146 days.
                        AguinaldoPro = tr.PrestacionAguinaldo / 365
                        S_dias = DiasProporcion
                        AguinaldoProp = AguinaldoPro * S_dias * tr.SueldoDiario

                        .Item("30").Cap3 = DiasProporcion
                        .Item("30").Cap1 = AguinaldoPro * S_dias
                        .Item("30").Total = AguinaldoProp

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim dia As Integer = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1) 'antiguedad por días
                        Dim dtDifer As System.Data.DataTable
                        Dim dRowDiferenciales As System.Data.DataRow

                        ' Years are rounded the same way as in p_20A_VacacionesProporcion: CInt
                        ' rounds to nearest with ties to even, and 0 becomes 1.
                        dia = CInt(dia / 365) 'antiguedad por año
                        dia = Convert.ToInt32(Decimal.Truncate(dia))
                        dia = IIf(dia <= 0, 1, dia)

                        S_dias = 0
                        dtDifer = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dia)
                        If Not dtDifer Is Nothing Then
                            dRowDiferenciales = dtDifer.Rows(0)
                            ' S_dias is an Integer, so a fractional AGUINALDO_DIF is rounded when
                            ' it is assigned. A Nothing table leaves the Total at 0.
                            S_dias = IIf(Not IsDBNull(dRowDiferenciales("AGUINALDO_DIF")), dRowDiferenciales("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = S_dias
                        .Item("30").Total = S_dias * tr.SueldoDiario

                    End If

                End If


                Dim Exenta As Double
                ' The yearly exempt cap is 30 daily bases, reduced by EX30's annual accumulation
                ' and floored at 0. Example: a base of 100 gives 3000, and with 1000 already
                ' accumulated, 2000 remains.
                Exenta = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                Exenta -= mANUALES.Item("EX30").AcumuladoAnual

                Exenta = IIf(Exenta < 0, 0, Exenta)

                ' Example: a Total of 2400 against 2000 remaining gives Exento and EX30 of 2000
                ' and Gravado of 400. This method writes EX30 but does not add anything to PGR1.
                If .Item("30").Total > Exenta And Exenta > 0 Then
                    .Item("EX30").Total = Exenta
                    .Item("30").Exento = Exenta
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf .Item("30").Total <= Exenta And Exenta > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf Exenta = 0 Then
                    ' With no exemption left, EX30 and Exento are 0 and the whole Total is
                    ' Gravado.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 32's Cap1 day count and Total. Clave F05 always takes the computed path with Cap3 as
    ''' the daily rate, even when 32 is captured; every other clave uses SueldoDiario. Exento and
    ''' Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)


        Try
            'Proporcional, inciso C fracc II
            ' de tres meses, inciso A Fracc II

            With mCONCEPTOS("32")

                ' For a captured entry with a clave other than F05, the first nonzero Cap decides:
                ' Cap1 as days at SueldoDiario, or Cap2 or Cap3 as an amount.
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

                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The finiquito fields are checked in priority order: AntiguedadMonto as a
                        ' ready amount, with Cap1 back-computed as amount/salary; then
                        ' IndemnizacionMeses at 30 days each; then IndeminizacionDias; then
                        ' AntiguedadDias. Example: 3 months at salary 500 give Cap1 90 and Total
                        ' 45000. When all four fields are zero, Cap1 and Total keep their earlier
                        ' values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If
                    Else
                        ' F05 follows the same priority but multiplies or divides by Cap3, so Cap3
                        ' must hold the daily rate before this runs.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3

                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 32A as a day count times SueldoDiario and makes it fully Gravado. The formula runs
    ''' only for clave F03 or when the worker's Antiguedad is at least 15, and in those cases it
    ''' replaces a captured Total as well.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim Exenta As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim dias As Double

                ' When 32A is captured, dias comes from Cap1 and Total from Cap2. dias then only
                ' decides whether the formula below runs, and feeds it when it does.
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    dias = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    ' Antigüedad: Calcula días
                    dias = mFINIQUITO.AntiguedadDias
                    ' Seniority in years is rounded up when the fraction is 0.49 or more and left
                    ' fractional otherwise. Example: 1000 days are 2.74 years, giving 3, while 900
                    ' days are 2.466 years and stay 2.466.
                    dias = dias / 365
                    If dias - Convert.ToDouble(Decimal.Truncate(dias)) >= 0.49 Then
                        dias = Convert.ToDouble(Decimal.Truncate(dias) + 1)
                    Else
                        dias = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If

                If dias > 0 Then

                    ' F03 and Antiguedad of 15 or more run the same formula, so meeting both
                    ' repeats it with the same result: Cap1 = dias × Antiguedad × 365 and Total =
                    ' Cap1 × SueldoDiario.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If


                    If mTRABAJADOR.Antiguedad >= 15 Then

                        mCONCEPTOS.Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                End If



                ' These lines run on every path, so 32A always ends fully Gravado. A non-captured
                ' entry that meets neither condition keeps its earlier Total.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' 32B changes only when it is captured, taking Cap1 as the Total. Otherwise the
                ' entry is left as it was, and no Exento, Gravado or PGR1 update happens here.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 33 from a daily rate capped at twice the daily base, times PrimaAntiguedad days per
    ''' year of seniority. Captured entries use Cap1 days at the capped rate or Cap2 as an amount.
    ''' Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            'parte exenta 
            Dim Exenta As Double
            Exenta = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim YearAux As Double

            If mCONCEPTOS.Item("33").Capturado = True Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The rate is capped. With a base of 100 the rate is at most 200, so a salary
                    ' of 300 is priced at 200 while a salary of 150 keeps 150.
                    If mTRABAJADOR.SueldoDiario > (Exenta * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Exenta * 2)

                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If


                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                'formula original
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'Antigüedad: Calcula años
                    YearAux = mFINIQUITO.Antiguedad
                    ' Years are rounded up when the fraction is 0.49 or more and truncated
                    ' otherwise: 4.5 becomes 5 and 4.3 becomes 4.
                    If YearAux - Convert.ToDouble(Decimal.Truncate(YearAux)) >= 0.49 Then
                        YearAux = Convert.ToDouble(Decimal.Truncate(YearAux) + 1)
                    Else
                        YearAux = Convert.ToDouble(Decimal.Truncate(YearAux))
                    End If

                    If mTRABAJADOR.SueldoDiario > (Exenta * 2) Then
                        ' Cap1 stores the PrimaAntiguedad days per year, not the total days; Total
                        ' multiplies the rate, those days and the rounded years. Example: rate
                        ' 200, 12 days and 5 years give 12000.
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Exenta * 2) * mFINIQUITO.PrimaAntiguedad * YearAux

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * YearAux
                    End If
                End If

                ' The test reads the worker's Antiguedad, while the years used come from the
                ' finiquito's Antiguedad. The block repeats the F03 formula, so meeting both
                ' conditions gives the same result. If neither condition holds, 33 keeps its
                ' earlier values.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    'Antigüedad: Calcula años
                    YearAux = mFINIQUITO.Antiguedad
                    If YearAux - Convert.ToDouble(Decimal.Truncate(YearAux)) >= 0.49 Then
                        YearAux = Convert.ToDouble(Decimal.Truncate(YearAux) + 1)
                    Else
                        YearAux = Convert.ToDouble(Decimal.Truncate(YearAux))
                    End If

                    If mTRABAJADOR.SueldoDiario > (Exenta * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = (Exenta * 2) * mFINIQUITO.PrimaAntiguedad * YearAux

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * YearAux


                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as its Total. Either way, the Total present is added to PGR1 and
    ''' made fully Gravado, so running this twice in one calculation would add it twice.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_ _
                                                (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry uses Cap2 before Cap1 and copies the result into 53E. The Total present,
    ''' captured or not, is then added to PGR1 and made fully Gravado.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_ _
                                               (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    .Item("53E").Total = .Item("41A").Total

                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry is Cap1 days at SueldoDiario, and the amount is also written into 40B as
    ''' fully Gravado. Only 41C's Total goes into PGR1, because p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs
    ''' earlier in ProcesarCalculoFiniquito and has already added 40B.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_ _
                                              (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * tr.SueldoDiario
                    'Info para incentivos
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 44 fully Exento and replaces EX44 with that Exento. p_44A_LiquidacionFondoAhorroEmpresa
    ''' then adds to EX44, so 44 has to run before 44A or 44A's share is overwritten.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' A captured entry uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when
                    ' all are zero.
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
                    mCONCEPTOS.Item("EX44").Total = .Exento


                Else
                    ' The balance of 54 plus 42's current Total form the amount. Without a 54
                    ' balance, 42's Total is added to whatever 44 already held.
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
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador but reads the 54A balance
    ''' and adds its Exento to EX44 instead of replacing it. Example: EX44 at 3000 from 44 plus a
    ''' 44A Exento of 3000 gives 6000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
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

    ''' <summary>
    ''' Computes 45 as SueldoDiario × days × a rate chosen by worker type, then mirrors it into 49.
    ''' 49 is split into Exento, capped at one daily base per day, and Gravado.
    ''' d_53_VALES_DESPENSA_FIN later reads 45's Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tr As CLS_TRABAJADORc
        Try

            tr = mTRABAJADOR
            Dim pe As CLS_PERIODO = mPERIODO
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim conA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasAnteriores As Double

            DiasAnteriores = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(tr.Clave.Trim, pe.Ejercicio, pe.MesAcumula)
            DiasAnteriores += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(tr.Clave.Trim, pe.Ejercicio, pe.MesAcumula)
            Dim dias As Integer


            ' dias prefers DNOM: DVIG is used only when DNOM is 0, and when both are zero dias
            ' stays 0. dias is an Integer, so fractional totals are rounded when assigned.
            If con.Item("DVIG").Total <> 0 And con.Item("DNOM").Total = 0 Then
                dias = con.Item("DVIG").Total
            ElseIf con.Item("DVIG").Total = 0 And con.Item("DNOM").Total <> 0 Then
                dias = con.Item("DNOM").Total
            ElseIf con.Item("DVIG").Total <> 0 And con.Item("DNOM").Total <> 0 Then
                dias = con.Item("DNOM").Total
            End If

            ' SEPD and DPEND days are added on top. Example: DNOM 15, SEPD 2 and DPEND 0 give 17.
            dias = dias + con.Item("SEPD").Total + con.Item("DPEND").Total


            Dim UMA As Double = IIf(con.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' UMA×30/30×dias reduces to one daily base per day: a base of 100 and 17 days give a
            ' cap of 1700.
            Dim Bruto As Double = UMA * 30
            Bruto = Bruto / 30 * dias


            Dim Monto As Double
            Dim Porce As Double
            Dim MontoExento As Double

            ' Monto is still 0 at this point, so 45 starts from zero on every run before either
            ' branch sets it.
            con.Item("45").Total = Monto

            If con.Item("45").Capturado Then

                ' A captured entry takes Cap1 as the amount, and all of it becomes Exento in 49
                ' without the daily-base cap.
                Monto = con.Item("45").Cap1
                con.Item("45").Total = Monto
                con.Item("49").Total = con.Item("45").Total
                con.Item("EX49").Total = Monto
                con.Item("49").Exento = Monto
                con.Item("49").Gravado = con.Item("49").Total - con.Item("49").Exento
            Else
                ' Worker types whose first character is S use ValesDespensaSp, and every other
                ' type uses ValesDespensaCp.
                If Mid(tr.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porce = gPARAMS02.ValesDespensaSp
                Else
                    Porce = gPARAMS02.ValesDespensaCp
                End If
                Monto = tr.SueldoDiario * dias * Porce
                con.Item("45").Total = Monto
                ' Example: SueldoDiario 400, 17 days and a rate of 0.1 give 680, which is under
                ' the 1700 cap, so all of it is Exento and Gravado is 0.
                MontoExento = IIf(con.Item("45").Total <= Bruto, con.Item("45").Total, Bruto)
                con.Item("49").Total = con.Item("45").Total
                con.Item("EX49").Total = MontoExento
                con.Item("49").Exento = MontoExento
                con.Item("49").Gravado = con.Item("49").Total - con.Item("49").Exento


            End If


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & tr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45A only when it is captured: Cap2 as a fixed amount, or Cap1 prorated by the
    ''' current period's day count VS and capped at 30 daily bases rounded to a whole amount. A
    ''' non-captured entry stays 0. The Total goes into PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim cana As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pe As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0
                tr.LoadKardexBasico()

                Dim dias As Double
                Dim DiasMes As Double
                Dim VS As Double = 0
                Dim VF As Double = 0

                Dim Bruto As Double

                DiasMes = Date.DaysInMonth(Year(pe.FechaInicial), Month(pe.FechaInicial))

                ' VS adds DVIG, DVAC, SEPD and DPEND, subtracts DAUS and adds DIASO. DVAC here
                ' holds the value p_20A_VacacionesProporcion wrote earlier. Example: 10 + 2 + 2 +
                ' 0 - 1 + 0 = 13.
                VS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                VS = VS - .Item("DAUS").Total
                VS = VS + .Item("DIASO").Total 'Permiso Solidario

                VF = cana.Item("DVIG").AcumuladoMensual + cana.Item("DVAC").AcumuladoMensual + _
                     cana.Item("SEPD").AcumuladoMensual + cana.Item("DPEND").AcumuladoMensual
                VF = VF - cana.Item("DAUS").AcumuladoMensual
                VF = VF + cana.Item("DIASO").AcumuladoMensual

                dias = VS + VF


                Dim UMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Bruto = UMA * 30
                ' Math.Round without a mode rounds halves to even: 3001.5 becomes 3002 and 3002.5
                ' also becomes 3002.
                Bruto = Math.Round(Bruto, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        'tope de los vales
                        If tr.CategoriaFactor.Trim = "C" Then
                            ' Category C prorates Cap1 over a flat 30 days; other categories use
                            ' the real length of the month of FechaInicial. Example: Cap1 900 and
                            ' VS 10 give 300 for category C, and 900/28*10 = 321.43 in a 28-day
                            ' month.
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * VS
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * VS
                        End If

                        If .Item("45A").Total > Bruto Then
                            .Item("45A").Total = Bruto
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' A captured entry takes the first nonzero Cap. Otherwise the Total comes from the 64
            ' balance when there is one, and without it the Total stays as it was. No Exento,
            ' Gravado or PGR1 change happens here.
            With mCONCEPTOS.Item("49Y")
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' Only a captured entry changes: its Total becomes the first nonzero of Cap1, Cap2 and
            ' Cap3, or 0.
            With mCONCEPTOS.Item("49Z")
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal AplicaPagoSubs As Boolean)
        Try

            ' Hands the whole step to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the same
            ' collections and the AplicaPagoSubs flag. The method is Overridable, so a derived
            ' class can replace it.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Parametria de la empresa
                If .Item("53").Capturado Then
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

    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured entry takes the first nonzero Cap. Otherwise, when a 54 balance exists,
            ' Total is the 54 balance + the 54A balance + twice 42's current Total - the annual
            ' accumulation of 54B. Example: 5000 + 5000 + 2×200 - 1000 = 9400. Without a 54
            ' balance, Total stays as it was.
            Dim Devolver As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + cons.Item("42").Total * 2 - Devolver
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pe As CLS_PERIODO = mPERIODO
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim cana As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim UMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' 58 is reset to 0 first. A captured entry then takes Cap1; otherwise a charge
                ' applies only while DVIG's Total is nonzero.
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' And binds tighter than Or, so the flat CuotaSindicalMonto applies when
                        ' either category S, a nonzero amount and a company outside the listed
                        ' codes all hold, or the company is 005 with a sucursal other than 005.
                        ' The second group ignores category and amount: company 005, sucursal 001,
                        ' category X still gets the flat amount.
                        If tr.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                            (tr.ClaveCompania.Trim <> "001" And tr.ClaveCompania.Trim <> "002" And _
                            tr.ClaveCompania.Trim <> "003" And tr.ClaveCompania.Trim <> "004" And _
                            tr.ClaveCompania.Trim <> "006" And tr.ClaveCompania.Trim <> "012" And _
                            tr.ClaveCompania.Trim <> "009") Or _
                            (tr.ClaveCompania.Trim = "005" And tr.ClaveSucursal.Trim <> "005") Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else

                            ' In category S, company 003 is charged 3% of SueldoDiario per DNOM
                            ' day: salary 400 and 15 days give 180. Company 009 is charged twice
                            ' CuotaSindicalMonto minus what 58A has accumulated this month: 50×2 -
                            ' 30 = 70. Every other case keeps 0.
                            If tr.CategoriaFactor.Trim = "S" Then

                                If tr.ClaveCompania.Trim = "003" Then
                                    .Item("58").Total = tr.SueldoDiario * 0.03 * .Item("DNOM").Total
                                End If


                                If tr.ClaveCompania.Trim = "009" Then
                                    If .Item("DNOM").Total > 0 Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - cana.Item("58A").AcumuladoMensual
                                    End If
                                End If


                            End If
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cana As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pe As CLS_PERIODO = mPERIODO
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR

                ' Applies only to companies 009 and 012 in category S with at least one DNOM day.
                ' A captured entry uses Cap1; otherwise the charge tops the month's accumulated
                ' 58A up to 69, so 40 already charged gives 29. At 69 or more, Total is not
                ' assigned.
                If tr.ClaveCompania.Trim = "009" Or tr.ClaveCompania.Trim = "012" Then
                    If tr.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If cana.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - cana.Item("58A").AcumuladoMensual
                            End If

                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Parametria de la empresa
                Dim cana As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pe As CLS_PERIODO = mPERIODO
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR

                ' Uses the same gate as d_58A_SEGURO_VIDA_CROC_FIN_ but tops the month's
                ' accumulated 58B up to 5: 2 already charged gives 3, and at 5 or more Total is
                ' not assigned.
                If tr.ClaveCompania.Trim = "009" Or tr.ClaveCompania.Trim = "012" Then
                    If tr.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If cana.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - cana.Item("58B").AcumuladoMensual
                            End If

                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim pe As CLS_PERIODO = mPERIODO
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim conA As CLS_COLLECTION_CONCEPTOS = mANUALES


            ' 66 is charged only when 56's Total is nonzero; otherwise it is set to 0.
            ' ProcesarCalculoFiniquito calls this method only when DVIG's Total is positive.
            If con.Item("56").Total <> 0 Then

                If con.Item("66").Capturado Then

                    ' For a captured entry, the first nonzero Cap sets the Total and ends the
                    ' method. With all three Caps at zero, Total becomes Cap1, which is 0.
                    If con.Item("66").Cap1 <> 0 Then
                        con.Item("66").Total = con.Item("66").Cap1
                        Exit Function

                    ElseIf con.Item("66").Cap2 <> 0 Then
                        con.Item("66").Total = con.Item("66").Cap2
                        Exit Function

                    ElseIf con.Item("66").Cap3 <> 0 Then
                        con.Item("66").Total = con.Item("66").Cap3
                        Exit Function

                    Else
                        con.Item("66").Total = con.Item("66").Cap1
                    End If

                Else
                    ' Tops the bimonthly accumulation up to PolizaSeguroInfonavit: a policy of 30
                    ' with 10 accumulated gives 20, and at or above the policy the Total is 0.
                    If conA.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        con.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - conA.Item("66").AcumuladoBimestral
                    Else
                        con.Item("66").Total = 0
                    End If

                End If
            Else
                con.Item("66").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function


    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim tr As CLS_TRABAJADORc = mTRABAJADOR
                Dim pe As CLS_PERIODO = mPERIODO

                ' Only a captured entry changes: its Total becomes Cap1.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pe As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0
            Dim DiasSumar As Integer = 0


            If con.Item("DINCAP").Capturado Then
                con.Item("DINCAP").Total = con.Item("DINCAP").Cap1
            Else
                '#####################################################################################################################
                Dim ffi As Date
                Dim FechaFinMax As Date
                Dim dtAusentismos As DataTable
                Dim dRowDiasConsultados As DataRow()
                Dim condicion As String

                ' TipoCorteIncapacidades A uses the period's cut-off dates; any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    ffi = pe.FechaCorteInicial : FechaFinMax = pe.FechaCorteFinal
                Else
                    ffi = pe.FechaInicial : FechaFinMax = pe.FechaFinal
                End If

                'CASO ESPECIAL VERIFICAR ESTOS CASOS CUANDO HAYA ES ALTA CON FALTAS
                If tr.FechaUltimoMov >= ffi And tr.FechaUltimoMov <= FechaFinMax Then
                    ' When the last movement date falls inside the window, counting starts there,
                    ' so rows dated before it are not counted.
                    ffi = tr.FechaUltimoMov
                End If

                dtAusentismos = tr.GetAusentismos()
                If Not dtAusentismos Is Nothing Then
                    condicion = "(fecha_ausentismo>=#" & Format(ffi, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(FechaFinMax, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"
                    ' Each matching row adds one. With no absence table the count stays at 0.
                    dRowDiasConsultados = dtAusentismos.Select(condicion)

                    DiasSumar = dRowDiasConsultados.Length
                End If
                '#####################################################################################################################

                con.Item("DINCAP").Total = DiasSumar

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pe As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0

            ' A captured entry takes Cap1. Otherwise rows are counted only when PagoVigencia is
            ' NO, and the count goes into both Cap1 and Total; for any other PagoVigencia, DIASF
            ' is left unchanged.
            If con.Item("DIASF").Capturado Then
                con.Item("DIASF").Total = con.Item("DIASF").Cap1
            Else
                'CALCULA FALTAS PARA TODOS LOS INCISOS EN FINIQUITO , 01,02,03 etc
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim condicion As String
                    Dim dRowFaltas As DataRow()
                    Dim ffi As Date
                    Dim FechaFinMax As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ffi = pe.FechaCorteInicial : FechaFinMax = pe.FechaCorteFinal
                    Else
                        ffi = pe.FechaInicial : FechaFinMax = pe.FechaFinal
                    End If

                    'FALTAS ANTES DE LA ULTIMA ALTA
                    If tr.FechaUltimoMov >= ffi And tr.FechaUltimoMov <= FechaFinMax Then
                        ffi = tr.FechaUltimoMov
                    End If

                    ' Quotes in the clave are doubled for the Select expression, and the filter
                    ' matches on cve146 alone.
                    condicion = "(cve146='" & Replace(tr.Clave.Trim, "'", "''") & "')"
                    dRowFaltas = gdtFALTAS.Select(condicion)
                    dias = dRowFaltas.Length

                    ' Nomina type 1 caps the count at 6: 8 rows give 6, and other nomina types
                    ' keep the full count.
                    If tr.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    con.Item("DIASF").Cap1 = dias
                    con.Item("DIASF").Total = dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim tr As CLS_TRABAJADORc
        Dim dias As Integer
        Try

            tr = mTRABAJADOR
            Dim pe As CLS_PERIODO = mPERIODO
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            dias = 0

            ' Cap1 is used when 20 is captured or when Cap1 is nonzero. Otherwise DVIG is
            ' DiasTrabajados minus DVAC's Total, capped at 15 - DVAC for workers other than SA in
            ' a month-end period when PagoConfianza is on. Example: 18 days worked and 3 of
            ' vacation give 12 under the cap and 15 without it.
            If con.Item("DVIG").Cap1 <> 0 Or con.Item("DVIG").Capturado Then
                con.Item("DVIG").Total = con.Item("DVIG").Cap1
            Else
                'SOL 14 SEP 2010
                If gPARAMS02.PagoConfianza Then
                    If tr.TipoTrabajador.Trim <> "SA" And pe.IsMesFin Then
                        ' The cap needs both pe.Dias of at least 15 and more than 15 days worked;
                        ' exactly 15 days worked takes the uncapped branch, which gives the same
                        ' number.
                        If pe.Dias >= 15 And tr.DiasTrabajados > 15 Then
                            con.Item("DVIG").Total = 15 - con.Item("DVAC").Total
                        Else
                            con.Item("DVIG").Total = tr.DiasTrabajados - con.Item("DVAC").Total
                        End If
                    Else
                        con.Item("DVIG").Total = tr.DiasTrabajados - con.Item("DVAC").Total
                    End If
                Else
                    con.Item("DVIG").Total = tr.DiasTrabajados - con.Item("DVAC").Total
                End If


            End If


            ' The clamp keeps DVIG at 0 when the vacation days exceed the days worked.
            If con.Item("DVIG").Total < 0 Then
                con.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & tr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tr As CLS_TRABAJADORc
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim pe As CLS_PERIODO
        Dim tabladaus As DataTable
        Dim dRowDiasConsultados As DataRow()
        Dim condicion As String
        Dim dias As Integer
        Dim FechaFinMax As Date
        Dim FechaInicioMin As Date
        Try

            tr = mTRABAJADOR
            con = mCONCEPTOS
            pe = mPERIODO


            Dim mes As Integer = CInt(pe.FechaCorteFinal.Month.ToString) - 1
            Dim ano As Integer = CInt(pe.FechaCorteFinal.Year.ToString)
            If mes <= 0 Then

                mes = 12

                ano = ano - 1
            End If

            FechaInicioMin = New Date(ano, mes, 23)
            FechaFinMax = New Date(pe.FechaCorteFinal.Year, pe.FechaCorteFinal.Month, 22)


            tabladaus = tr.GetAusentismos()

            If Not tabladaus Is Nothing Then
                ' Counts absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial
                ' and FechaCorteFinal. With no absence table the count is 0.
                condicion = "(fecha_ausentismo>=#" & Format(pe.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(pe.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                dRowDiasConsultados = tabladaus.Select(condicion)
                dias = dRowDiasConsultados.Length
            End If


            ' DAUS is overwritten, not accumulated, and then subtracted from DVIG, which must
            ' already hold its value. Example: DVIG 15 with 4 rows gives 11. Running this twice
            ' subtracts the same DAUS again.
            con.Item("DAUS").Total = 0
            con.Item("DAUS").Total = dias
            con.Item("DVIG").Total -= con.Item("DAUS").Total


            If con.Item("DVIG").Total < 0 Then
                con.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TOTA As Double
                Dim rede As Double

                ' Rounds the net PERC - DEDU to a whole amount and pushes the rounding difference
                ' into REDO and DEDU, so PERC - DEDU equals TOTA afterwards. Example: 1234.56
                ' gives TOTA 1235 and REDO -0.44, and DEDU falls by 0.44; 1234.40 gives 1234 and
                ' REDO 0.40.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round to 0 digits rounds halves to even: 1234.50 becomes 1234 and 1235.50
                ' becomes 1236.
                TOTA = Math.Round(.Item("TOTA").Total, 0)
                rede = .Item("TOTA").Total - TOTA
                rede = Math.Round(rede, 2)
                .Item("REDO").Total = rede
                .Item("TOTA").Total = TOTA
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Hands the step to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito
            ' calls it right after 32, 32A, 32B and 33 have their Totals.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker by calling the concept steps in a fixed order over
    ''' the same collections. The order is the data flow, because later steps read Totals and Caps
    ''' that earlier ones wrote. A step that throws inside one of this class's methods shows its
    ''' message and the next step still runs; anything thrown by the other calls reaches the Catch
    ''' below and skips the rest.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            'PRORRATAS 
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day-count concepts run before any amount is priced, because the perception steps
            ' read DVIG, DNOM, DVAC, SEPD and the absence counts these calls leave.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'FIN NUEVO PERMISO

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SEPD is computed only for SEMANAL periods whose TipoNomina is not 6. Otherwise SEPD
            ' keeps its existing value, which p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ still add in.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            'Fin de prorratas para finiquitos 
            '############################################################################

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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime is priced before the vacation, bonus and settlement amounts, and it adds
            ' its Gravado parts to PGR1 before c_PGR1_PERCEPCION_GRAVADA_ runs further down.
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
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_ because it
            ' seeds 21's Cap1 and Capturado. It also overwrites the DVAC produced in the day-count
            ' phase.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO) 'FINIQUITO 
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) 'INDEMNIZACION INCISO C (PAGO PROPORCIONAL Y TRES MESES)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is added to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ can overwrite it,
            ' so PGR1 receives the 40B value present at this point.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Finiquito
            ' p_45_ValesDespensa_FIN fills 45 and 49 before p_45A_ComplementoVales_FIN_ runs and
            ' before d_53_VALES_DESPENSA_FIN copies 45 in the deduction phase.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed here, before the deduction steps, and again near the end after
            ' every deduction has run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' The finiquito's AplicaPagoSubs flag is passed through to the overridable step.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56_CreditoInfonavit, and d_66_SEGURO_VIVIENDA_FIN_ further down, run only when
            ' DVIG's Total is positive.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '#########FUNCIONES EXTRAS D58

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '##################################

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'Para que las ordene al final 

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are computed again after every perception, deduction and provision
            ' step, just before c_CHEQ_NOMINA_ELECTRONICA_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
