' Computes the concepts of an employee's termination settlement by filling in entries of a shared
' concept collection, keyed by code, with Total, Exento and Gravado amounts and with the inputs
' Cap1 to Cap3. Each calculation first honours a captured value (Capturado, or a nonzero Cap
' field). Otherwise it derives the amount from the worker, period, settlement record, balances and
' monthly or annual accumulations. Taxable remainders go into the PGR1 or PGR2 accumulators, and
' exempt parts go into EX-prefixed entries and EXEN. ProcesarCalculoFiniquito drives the run: day
' counters, then earnings, exemptions, taxes, deductions, provisions and final totals, with later
' steps reading what earlier ones wrote. The functions return Nothing, so their results live only
' in the collections passed in, and each traps its own exceptions with a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.GENERALES
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Adds settlement variants of the concept calculations on top of CLS_DISENOS;
''' ProcesarCalculoFiniquito also calls, through Me, members not declared in this class, such as
''' p_01_Sueldo and d_52_Imss.
''' </summary>
Public Class CLS_DISENOS_fin
    Inherits CLS_DISENOS

    Dim OPERACION As String

#Region "FUNCIONES FINIQUITO"


    ''' <summary>
    ''' Prices captured overtime: concept 10 at double the hourly rate (daily wage / 8), 11 at
    ''' triple, and 17 and 18 at double the full daily wage per unit of Cap1. For 10, 17 and 18,
    ''' Cap2 is used as a direct amount when Cap1 is zero. Workers earning at most sm get the whole
    ''' amount exempt. Otherwise half of each amount is exemptible, the exemptions of 10, 17 and 18
    ''' are drawn in that order from one ceiling, limite, and taxed parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            '//Horas 200%
            ' DEFINIR   LAS HORAS DE7.3 EN EL DIA LUNES
            Dim m As Integer = CInt(IIf(mCONCEPTOS.Item("10").Cap1 < 9, 1, 2))
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are zeroed here; EX17 and EX18 are written only inside
                ' their own branches, yet all three EX entries are added to EXEN at the end.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                If .Item("10").Capturado Then
                    Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    Dim limite As Double = sm * 5 * m
                    ' hrs extras dobles suma el doble por ser hrs extras
                    If .Item("10").Cap1 <> 0 Then
                        ' Example: SueldoDiario 400 and Cap1 3 hours give 400 / 8 × 2 × 3 = 300.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' At or below sm the whole amount is exempt, nothing goes to PGR1, and limite
                    ' is not consulted.
                    If mTRABAJADOR.SueldoDiario <= (sm) Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' With sm 100 and m 1, limite is 500. A Total of 300 has half 150 ≤ 500,
                        ' so 150 is exempt and 150 is added to PGR1. A Total of 1400 has half 700
                        ' > 500, so 500 is exempt and 900 goes to PGR1.
                        If .Item("10").Total / 2 <= limite Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = limite
                            .Item("PGR1").Total += .Item("10").Total - limite
                            .Item("10").Exento = limite
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If


                End If
                '
                '   TRIPLES LUNES
                '
                If .Item("11").Capturado Then
                    ' Triple hours are fully taxable, so the whole amount goes to PGR1. Example:
                    ' SueldoDiario 400 and Cap1 2 give 50 × 3 × 2 = 300.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '
                '   HRS A DOBLES EN DIA DE DESCANSO
                '
                If .Item("17").Capturado Then
                    Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    Dim limite As Double = sm * 5 * m
                    ' hrs extras dobles
                    If .Item("17").Cap1 <> 0 Then
                        ' Unlike concept 10, the rate here is the full daily wage, not the hourly
                        ' one: SueldoDiario 400 and Cap1 1 give 800.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= (sm) Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only what EX10 left of limite is available here. Example: limite 500,
                        ' EX10 150 and a Total of 800 give half 400; 400 + 150 > 500, so EX17 =
                        ' 350 and PGR1 receives 800 − 350 = 450.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= limite Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = limite - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = limite - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                '
                '   HRS A DOBLES EN DIA FESTIVO
                '
                If .Item("18").Capturado Then
                    Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    Dim limite As Double = sm * 5 * m
                    ' hrs extras dobles
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= (sm) Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The ceiling left for concept 18 is limite minus both EX10 and EX17, so
                        ' above sm the three exemptions are drawn from one shared amount in the
                        ' order 10, 17, 18.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= limite Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = limite - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = limite - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
                ' EXEN is added to, not assigned, so each call adds the three EX values on top of
                ' whatever EXEN already holds.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total


            End With

        Catch ex As Exception
            ' The message box reports and absorbs the error, and any totals assigned before the
            ' failure stay in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the Sunday premium from one of three inputs, checked in order: Cap3 as a direct
    ''' amount, Cap2 as a day count, or Cap1 as a day count subject to exclusion checks. The exempt
    ''' part is sm per counted day, and the excess is taxed through PGR1. The branch is entered when
    ''' any Cap value is nonzero or the concept is captured; otherwise only the final EXEN step
    ''' runs.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim dev_ As Double = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total

            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then


                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                        ' In the direct-amount case the exemption still uses the Cap2 day count;
                        ' with Cap2 = 0 the ceiling is 0 and a positive amount is fully taxed.
                        If .Item("19").Total > sm * .Item("19").Cap2 Then
                            .Item("EX19").Total = sm * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - sm * .Item("19").Cap2
                            .Item("19").Exento = sm * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap2 <> 0 Then

                        ' Example: Cap2 of 2 days, SueldoDiario 300 and PrimaDominical 0.25 give
                        ' 150; with sm 100 the ceiling is 200, so all 150 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                        If .Item("19").Total > sm * .Item("19").Cap2 Then
                            .Item("EX19").Total = sm * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - sm * .Item("19").Cap2
                            .Item("19").Exento = sm * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Any nonzero position means the trimmed type is a whole entry of the
                        ' exclusion list. Exit Function also skips the EXEN accumulation at the end.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            Exit Function
                        End If
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            Exit Function
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Exit Function
                        End If
                        ' Workers with either rest day equal to DOMINGO after trimming get no
                        ' premium on this Cap1 path; the Cap2 and Cap3 paths do not check rest
                        ' days.
                        If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim sm As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                        ' Example: Cap1 3, SueldoDiario 500 and PrimaDominical 0.25 give 375; sm
                        ' 100 gives a ceiling of 300, so 300 is exempt and 75 goes to PGR1.
                        If .Item("19").Total > sm * .Item("19").Cap1 Then
                            .Item("EX19").Total = sm * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - sm * .Item("19").Cap1
                            .Item("19").Exento = sm * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If

                End If
                ' Runs whether or not a branch above set EX19, adding the current EX19 to EXEN.
                .Item("EXEN").Total += .Item("EX19").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 20A as a day count in Cap1 and an amount in Total, copies the day count into
    ''' DVAC, and hands it to concept 21 when that concept has no captured input. A captured 20A
    ''' takes Cap1 × SueldoDiario or the Cap2 amount. Otherwise the settlement key chooses between a
    ''' pro-rata of the yearly entitlement since the last anniversary and a factor looked up by
    ''' years of service.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else


                    ''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''   P R O P O R C I O N   D E   F I N I Q U I T O
                    ''''''''''''''''''''''''''''''''''''''''''''''''''


                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then

                        Dim dias As Integer
                        Dim vacaciones_proporcion As Double = 0
                        Dim Vacaciones_dif As Double
                        Dim dias_proporcion As Double
                        Dim vacaciones_arropio As Double

                        ' The window starts at the anniversary of FechaIngreso returned by
                        ' fnUltimoAniversario; if termination precedes it, the window moves back
                        ' one year so it ends on the termination date.
                        Dim ultimo_aniv As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < ultimo_aniv Then ultimo_aniv = DateAdd(DateInterval.Year, -1, ultimo_aniv)

                        ' Inclusive day count: an anniversary on 1 March and termination on 31
                        ' March give 31 days.
                        Dim diaxperiodo As Integer = DateDiff(DateInterval.Day, ultimo_aniv, mFINIQUITO.FechaBaja) + 1


                        ' Daily accrual is the yearly entitlement over 365. Example:
                        ' PrestacionVacaciones 12 and 146 days give 12 / 365 × 146 = 4.8 days, and
                        ' at SueldoDiario 300 the amount is 1440.
                        Dim x As Double = oTRABAJADOR.PrestacionVacaciones / 365
                        dias_proporcion = vacaciones_proporcion
                        dias_proporcion += (x * diaxperiodo)
                        vacaciones_arropio = dias_proporcion * oTRABAJADOR.SueldoDiario
                        Vacaciones_dif = (vacaciones_arropio + .Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)

                        'Vacaciones ganadas
                        .Item("20A").Cap1 = dias_proporcion
                        .Item("20A").Total = vacaciones_arropio
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ''NO PAGAR PRIMA VACACIAONAL EN PROPORCION ESTA EN FALSO
                        mCONCEPTOS.Item("21").Cap1 = 0
                        ' Concept 21 is cleared here so that the check after the With block copies
                        ' these proportional days into it and marks it captured.
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim dias As Integer

                        ' Years of service are rounded to the nearest whole year by CInt (ties to
                        ' even), with a floor of 1: 547 days give 1.499 → 1, 548 days give 1.501 →
                        ' 2, and less than half a year still gives 1.
                        dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        dias = CInt((dias / 365))
                        dias = Convert.ToInt32(Decimal.Truncate(dias))

                        dias = CInt(IIf(dias <= 0, 1, dias))

                        Dim v_dif As Double = 0

                        ' FactoresDiferentes is queried with the company, the fixed codes SAE and
                        ' SA, and the year count. Only the first row's VACACIONES_DIF is read,
                        ' with DBNull taken as 0; a Nothing table leaves v_dif at 0, and an empty
                        ' table makes Rows(0) throw into the Catch.
                        Dim DT As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                        If Not DT Is Nothing Then
                            Dim DRow As DataRow = DT.Rows(0)
                            v_dif = CDbl(IIf(Not IsDBNull(DRow("VACACIONES_DIF")), DRow("VACACIONES_DIF"), 0))
                        End If

                        'Vacaciones ganadas
                        .Item("20A").Cap1 = v_dif
                        ' Here Cap1 holds the looked-up day figure directly, not a pro-rata.
                        .Item("20A").Total = v_dif * oTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If

                ' DVAC receives whatever day count Cap1 holds, so later steps that sum DVAC, such
                ' as p_45A_ComplementoVales_FIN_ and d_51_ISPT_ProyectaSUBSMen_FIN, include these
                ' days.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1


            End With

            ' Concept 21 inherits 20A's days only when it has no Cap3, no Cap1 and is not
            ' captured; marking it Capturado then sends p_21_PRIMA_VACACIONAL_FIN_ down its
            ' captured path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dispatches concept 21. When it is captured or has a Cap3, Cap2 is set to the worker's
    ''' f_pvaca and the captured calculation runs; otherwise the proportional calculation runs, and
    ''' both receive the same worker, period and collections.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, mCONCEPTOS, oCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, mCONCEPTOS, oCONCEPTOSANUALES)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 from captured input or from the settlement. It then splits the amount into
    ''' an exempt part and a taxed part added to PGR2, limiting the exempt part to sm × 30 less what
    ''' EX30 has already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS

                Dim dias As Integer
                Dim saux As Double

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = (mTRABAJADOR.SueldoDiario) * .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    ''''''''''''''''' 32   P R O P O R C I O N

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Jan 1 of the termination year.
                        Dim fecha_inicio As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A worker hired during the termination year accrues from the hire date
                        ' instead of 1 January.
                        If mFINIQUITO.FechaIngreso >= fecha_inicio Then fecha_inicio = mFINIQUITO.FechaIngreso

                        Dim dtAusen As DataTable = mTRABAJADOR.GetAusentismos()

                        ' DateDiff counts whole days exclusive of the end date; the +1 further
                        ' down makes the count inclusive.
                        dias = DateDiff(DateInterval.Day, fecha_inicio, mFINIQUITO.FechaBaja)


                        'Quitar los dias faltados 
                        Dim rows() As DataRow
                        Dim cause As String
                        Dim total_faltas As Integer

                        If Not dtAusen Is Nothing Then

                            ' The filter covers both ends of the window, and only absence types F,
                            ' P, X and S reduce the count, one day per matching row; with no
                            ' absence table total_faltas stays 0.
                            cause = "(fecha_ausentismo>=#" & Format(fecha_inicio, "MM/dd/yyyy") & "#)" &
                                    " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" &
                                    " AND (tipo_ausentismo IN ('F','P','X','S'))"

                            rows = dtAusen.Select(cause)
                            total_faltas = rows.Length
                        End If

                        ' Example: employed all year and terminated on 31 March of a non-leap
                        ' year, DateDiff gives 89, two absences leave 87, and the inclusive +1
                        ' gives 88. A termination before the start date yields 0 days.
                        dias = dias - total_faltas
                        If mFINIQUITO.FechaBaja >= fecha_inicio Then
                            dias += 1
                        Else
                            dias = 0
                        End If

                        '''''''''''''PROPORCION
                        Dim x As Double = mTRABAJADOR.PrestacionAguinaldo / 365

                        Dim aguinaldo_proporcion As Integer = dias
                        ' With PrestacionAguinaldo 15, 88 days give 15 / 365 × 88 ≈ 3.616 days,
                        ' and at SueldoDiario 300 an amount of about 1084.93; Cap1 keeps the day
                        ' figure.
                        saux = x * aguinaldo_proporcion * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = x * aguinaldo_proporcion
                        .Item("30").Total = saux

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Uses the same rounded year count as p_20A_VacacionesProporcion, floored
                        ' at 1; here AGUINALDO_DIF is read into an Integer, so a fractional factor
                        ' is rounded by CInt.
                        dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        dias = CInt((dias / 365))
                        dias = Convert.ToInt32(Decimal.Truncate(dias))

                        dias = CInt(IIf(dias <= 0, 1, dias))

                        Dim v_dif As Integer = 0

                        Dim DT As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                        If Not DT Is Nothing Then
                            Dim DRow As DataRow = DT.Rows(0)
                            v_dif = CInt(IIf(Not IsDBNull(DRow("AGUINALDO_DIF")), DRow("AGUINALDO_DIF"), 0))
                        End If

                        .Item("30").Cap1 = v_dif
                        .Item("30").Total = v_dif * mTRABAJADOR.SueldoDiario

                    End If


                End If
                ' The ceiling is sm × 30 minus EX30 already accumulated this year, and never below
                ' 0. Example: sm 100 gives 3000; with 1200 already exempt, 1800 remains, so a
                ' Total of 2500 splits into 1800 exempt and 700 to PGR2.
                saux = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                saux -= mANUALES.Item("EX30").AcumuladoAnual
                saux = CDbl(IIf(saux < 0, 0, saux))
                If .Item("30").Total > saux Then
                    .Item("EX30").Total = saux
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = saux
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

    ''' <summary>
    ''' Sets concept 32 from a captured value or from the settlement's AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias or AntiguedadDias, taking the first nonzero one in
    ''' that order. If none is nonzero, the concept keeps its previous values. Settlement key F05
    ''' ignores captured input and uses Cap3 as the daily rate in place of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim oc32 As CLS_CONCEPTO = mCONCEPTOS.Item("32")

            ' A captured 32 is honoured only when the settlement key is not F05; with F05 a
            ' captured concept falls through to the F05 branch below.
            If oc32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If oc32.Cap1 <> 0 Then
                    oc32.Total = oc32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf oc32.Cap2 <> 0 Then
                    oc32.Total = oc32.Cap2
                Else
                    oc32.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is converted back to days for Cap1; for example, 9000 at
                        ' SueldoDiario 300 is 30 days.
                        oc32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        oc32.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: 3 months at SueldoDiario 300 give Cap1 90
                        ' and Total 27000.
                        oc32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oc32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oc32.Cap1 = mFINIQUITO.IndeminizacionDias
                        oc32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oc32.Cap1 = mFINIQUITO.AntiguedadDias
                        oc32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If


                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same precedence as above, but Cap3 supplies the daily rate, so it has to
                        ' be set beforehand for both the amount and the day conversion.
                        oc32.Cap1 = mFINIQUITO.AntiguedadMonto / oc32.Cap3
                        oc32.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        oc32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        oc32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * oc32.Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        oc32.Cap1 = mFINIQUITO.IndeminizacionDias
                        oc32.Total = mFINIQUITO.IndeminizacionDias * oc32.Cap3

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        oc32.Cap1 = mFINIQUITO.AntiguedadDias
                        oc32.Total = mFINIQUITO.AntiguedadDias * oc32.Cap3

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32A from captured input. Otherwise it derives a rounded year count for
    ''' settlement key F03, and again for any worker whose Antiguedad is at least 15; when both
    ''' apply, the second block recomputes the same values. The amount is recorded fully taxable
    ''' here, and c_EXENTOS_INDEMNIZACION_ later reassigns its Exento and Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim sm As Double

            With mCONCEPTOS
                sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                '''''''''      DB A LA FECHA CUMPLIDA

                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else

                    '''''''''' P R O P O R S I O N   D E   F I N I Q U I T O 

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim dias As Double = mFINIQUITO.AntiguedadDias
                        dias = dias / 365

                        ' REDONDEAR ANOS CUMPLIDOS SI TIENE 6 MESES 15 DIAS SE LE PAGA UN ANO COMPLETO
                        If (dias - Convert.ToDouble(Decimal.Truncate(dias))) >= 0.49 Then
                            dias = Convert.ToDouble(Decimal.Truncate(dias) + 1)
                        Else
                            dias = mFINIQUITO.AntiguedadDias / 365
                        End If


                        ' Cap1 is the year figure multiplied by Antiguedad × 365, and Total is
                        ' Cap1 times SueldoDiario.
                        mCONCEPTOS.Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    ' This check is independent of the settlement key, so with Antiguedad of 15 or
                    ' more it runs even when the key is not F03.
                    If (mTRABAJADOR.Antiguedad >= 15) Then
                        Dim dias As Double = mFINIQUITO.AntiguedadDias
                        dias = dias / 365

                        ' REDONDEAR ANOS CUMPLIDOS SI TIENE 6 MESES 15 DIAS SE LE PAGA UN ANO COMPLETO
                        If (dias - Convert.ToDouble(Decimal.Truncate(dias))) >= 0.49 Then
                            dias = Convert.ToDouble(Decimal.Truncate(dias) + 1)
                        Else
                            dias = mFINIQUITO.AntiguedadDias / 365
                        End If


                        mCONCEPTOS.Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)

                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If
                End If

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B takes Cap1 as its amount when captured and otherwise keeps the Total it already
    ''' holds; either way it is recorded as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets concept 33 with a daily base capped at twice SalarioMinimoZona from gPARAMS02 rather
    ''' than GetSalarioMinimo_. Captured input uses Cap1 days at the capped base or a Cap2 amount.
    ''' Otherwise only settlement key F03 computes it, as capped base × PrimaAntiguedad() × the
    ''' settlement's Antiguedad, and other keys leave it untouched.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim sm As Double = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > sm * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (sm * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If (mFINIQUITO.ClaveFiniquito = "F03") Then
                    Dim anios As Double = mFINIQUITO.Antiguedad
                    ' Example: sm 100 caps the base at 200, so SueldoDiario 350 is paid as 200;
                    ' with PrimaAntiguedad() 12 and 4 years the amount is 200 × 12 × 4 = 9600.
                    If mTRABAJADOR.SueldoDiario > sm * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = anios
                        mCONCEPTOS.Item("33").Total = (sm * 2) * mFINIQUITO.PrimaAntiguedad() * anios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = anios
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario) * mFINIQUITO.PrimaAntiguedad() * anios
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Takes Cap1 as the amount when captured and otherwise keeps the existing Total; the Total is
    ''' added to PGR1 either way and nothing is exempt.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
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
    ''' Prefers Cap2 and falls back to Cap1, mirroring the captured result into 53E. PGR1 receives
    ''' the Total whether or not it was captured, and nothing is exempt.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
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
    ''' Captured days in Cap1 are paid at SueldoDiario, and the same amount is written to 40B with
    ''' no exemption. Only 41C's own Total is added to PGR1 here; 40B reaches PGR1 only through
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ if that runs afterwards.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * oTRABAJADOR.SueldoDiario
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
    ''' Sets concept 44 as fully exempt and assigns EX44 from it, so it has to run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44. Captured input takes the first
    ''' nonzero of Cap1, Cap2 and Cap3. Otherwise the 54 balance plus this run's concept 42 Total is
    ''' used.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("44")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
                oCONCEPTO.Exento = oCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            Else
                ' Without a 54 balance, the existing Total and Exento are kept and the concept 42
                ' amount is added on top of them.
                If mSALDOS.Item("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador using the 54A balance, but adds its exempt
    ''' amount to EX44 instead of assigning it. EX44 therefore ends up holding both exemptions; for
    ''' example, 5000 from 44 and 5000 from 44A leave EX44 at 10000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("44A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
                oCONCEPTO.Exento = oCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                ' Concept 42's Total is added here as well as in concept 44.
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from a day count and a per-type rate. It then rounds the amount, limits
    ''' it against a ceiling proportional to the days, and posts the exempt part to EX49, EXEN and
    ''' concept 49 and the rest to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim sAcumulado As Double
                sAcumulado = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)
                sAcumulado += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)

                Dim dias As Integer
                ' The day source is DNOM whenever it is nonzero, DVIG only when DNOM is zero, and
                ' 0 when both are zero; SEPD and DPEND are then added.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    dias = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    dias = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    dias = .Item("DNOM").Total
                End If

                dias = dias + .Item("SEPD").Total + .Item("DPEND").Total
                Dim sm As Double = gPARAMS02.SalarioMinimoZona
                ' The ceiling reduces to SalarioMinimoZona × dias: 100 and 15 days give 1500. A
                ' zero day count gives a zero ceiling, which skips the cap below.
                Dim limite As Double = sm * 30
                limite = limite / 30 * dias

                Dim vdesp As Double = 0
                .Item("45").Total = vdesp

                If .Item("45").Capturado Then
                    vdesp = .Item("45").Cap1
                Else
                    Dim val_emp As Double
                    ' The rate depends on the first letter of TipoTrabajador: S selects
                    ' ValesDespensaSp and any other letter ValesDespensaCp. Example: SueldoDiario
                    ' 300, 15 days and a rate of 0.1 give 450.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        val_emp = gPARAMS02.ValesDespensaSp
                    Else
                        val_emp = gPARAMS02.ValesDespensaCp
                    End If
                    vdesp = oTRABAJADOR.SueldoDiario * dias * val_emp
                End If

                .Item("45").Total = vdesp

                ' Rounding, capping and exemption apply only to a nonzero amount with Cap2 left at
                ' 0.
                If Not vdesp = 0 And .Item("45").Cap2 = 0 Then

                    If limite > 0 Then
                        If vdesp + mANUALES.Item("45").AcumuladoMensual > limite Then
                            vdesp = limite
                        End If
                    End If


                    ' Rounds up only above .5: 450.6 becomes 451, while 450.5 and 450.4 become
                    ' 450.
                    If ((vdesp - Convert.ToDouble(Decimal.Truncate(vdesp))) > 0.5) Then
                        vdesp = Convert.ToDouble(Decimal.Truncate(vdesp) + 1)

                    Else
                        vdesp = Convert.ToDouble(Decimal.Truncate(vdesp))
                    End If


                    Dim ex49 As Double
                    ' If this period plus the month's accumulated amount exceeds limite, the
                    ' exemption is limite minus the accumulated part, never below 0.
                    ex49 = CDbl(IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= limite, .Item("45").Total, Math.Max(0, limite - mANUALES.Item("45").AcumuladoMensual)))

                    ' Example: Total 1200, with 500 already accumulated this month and a ceiling
                    ' of 1500, gives 1700 > 1500, so ex49 = 1000, EXEN gains 1000 and PGR1 gains
                    ' 200.
                    .Item("EX49").Total = ex49
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("49").Exento = ex49
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45A is computed only from captured input and is otherwise 0. Cap2 is a direct
    ''' amount, while Cap1 is a monthly amount prorated by this run's days over 30 and limited to sm
    ''' × 30 rounded to units. The result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim dias As Double
                Dim mesReal As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO; for example, 12 + 3 + 0 + 0
                ' − 1 + 0 = 14, so a Cap1 of 3000 gives 3000 / 30 × 14 = 1400.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dias = dias - .Item("DAUS").Total
                dias = dias + .Item("DIASO").Total

                Dim diasMensualAcumulado As Double
                With mANUALES
                    diasMensualAcumulado = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    diasMensualAcumulado = diasMensualAcumulado - .Item("DAUS").AcumuladoMensual
                    diasMensualAcumulado = diasMensualAcumulado + .Item("DIASO").AcumuladoMensual
                End With

                Dim dias_ventad As Double
                dias_ventad = dias + diasMensualAcumulado


                Dim sm As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                Dim limite As Double = sm * 30
                ' Math.Round uses banker's rounding here, so a ceiling ending in exactly .5 rounds
                ' to the even unit.
                limite = Math.Round(limite, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * dias
                        If .Item("45A").Total > limite Then
                            .Item("45A").Total = limite
                        End If
                    End If
                Else
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes Cap1 when captured, otherwise the 64 balance when one exists, otherwise
    ''' keeps its current Total; nothing is posted to EXEN or PGR1 here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("49Y")
            With mCONCEPTOS

                If oCONCEPTO.Capturado Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from a captured Cap1; when it is not captured it keeps its current
    ''' Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("49Z")
            With mCONCEPTOS

                If oCONCEPTO.Capturado Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the month's tax withholding (51) or the credit paid out (51A) on the taxable base
    ''' accumulated in PGR1. It uses the table rows that GetTablaImpuestos113 and
    ''' GetTablaImpuestos115 return for that base, and subtracts what was already withheld or
    ''' credited this month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tPERIODO As CLS_PERIODO = mPERIODO
        Dim tCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try

            Dim impAM As Double
            Dim secuencia_mes As Integer = tPERIODO.SecuenciasMes - tPERIODO.SecuenciaActual + 1
            Dim impPER As Double
            ' sueldoNominal_ sums the day counters DVIG, DVAC, SEPD and DPEND and is used only to
            ' prorate a negative result below.
            Dim sueldoNominal_ As Double = tCONCEPTOS.Item("DVIG").Total + tCONCEPTOS.Item("DVAC").Total + tCONCEPTOS.Item("SEPD").Total + tCONCEPTOS.Item("DPEND").Total

            If secuencia_mes <= 0 Then
                secuencia_mes = 1
            End If

            ' A captured PGR1 replaces the monthly base outright; otherwise the base is this run's
            ' PGR1 plus the PGR1 already accumulated in the month.
            If tCONCEPTOS.Item("PGR1").Capturado Then
                tCONCEPTOS.Item("PGR1").Total = tCONCEPTOS.Item("PGR1").Cap1
                impAM = tCONCEPTOS.Item("PGR1").Total
            Else
                impAM = tCONCEPTOS.Item("PGR1").Total + tCONCEPTOSANUALES.Item("PGR1").AcumuladoMensual
            End If

            Dim itIspt As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(impAM)

            Dim itSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(impAM)

            Dim itCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(impAM)


            If tCONCEPTOS.Item("IMP1").Capturado Then
                tCONCEPTOS.Item("IMP1").Total = tCONCEPTOS.Item("IMP1").Cap1
            Else
                Dim ls_i As Double
                Dim c_f As Double
                Dim taza_ As Double
                Dim impuesto As Double
                ls_i = itIspt.LimiteInferior
                c_f = itIspt.CuotaFija

                taza_ = itIspt.Excedente / 100
                'calculo el impuesto total con dias del finiquito

                impuesto = ((impAM - ls_i) * taza_) + c_f

                ' Example: base 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 900 give
                ' (2000 × 0.2) + 900 = 1300; with 600 withheld earlier in the month, IMP1 is 700.
                tCONCEPTOS.Item("IMP1").Total = impuesto - tCONCEPTOSANUALES.Item("IMP1").AcumuladoMensual

            End If

            ' Crédito al Salario
            If tCONCEPTOS.Item("CRED").Capturado Then
                tCONCEPTOS.Item("CRED").Total = tCONCEPTOS.Item("CRED").Cap1
            Else
                Dim c_s As Double
                c_s = itCred.CuotaFija
                ' The credit is the table's CuotaFija for the whole monthly base, less the credit
                ' already given this month.
                tCONCEPTOS.Item("CRED").Total = c_s - tCONCEPTOSANUALES.Item("CRED").AcumuladoMensual

            End If

            impPER = tCONCEPTOS.Item("IMP1").Total - tCONCEPTOS.Item("CRED").Total

            ' Example: IMP1 700 and CRED 300 give 400 withheld in 51. IMP1 200 and CRED 500 give
            ' −300, which with 15 days becomes −300 / 30 × 15 = −150 in 51A, keeping its negative
            ' sign.
            If (impPER) > 0 Then
                tCONCEPTOS.Item("51").Total = impPER
                tCONCEPTOS.Item("51A").Total = 0
            Else
                tCONCEPTOS.Item("51").Total = 0
                impPER = impPER / 30 * sueldoNominal_
                tCONCEPTOS.Item("51A").Total = impPER
            End If


            ' A captured 51 or 51A overrides the computed split, each zeroing the other; when both
            ' are captured, 51A is applied last and wins.
            If tCONCEPTOS.Item("51").Capturado Then
                tCONCEPTOS.Item("51").Total = tCONCEPTOS.Item("51").Cap1
                tCONCEPTOS.Item("51A").Total = 0
            End If


            If tCONCEPTOS.Item("51A").Capturado Then
                tCONCEPTOS.Item("51A").Total = tCONCEPTOS.Item("51A").Cap1
                tCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & tTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 takes Cap1 when captured and otherwise copies concept 45's Total, with a negative
    ''' Total replaced by 0, so it reads 45 as a previous step left it.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 54B takes the first nonzero captured Cap. When not captured and a 54 balance exists,
    ''' it takes the 54 and 54A balances plus twice concept 42's Total, minus what 54B has
    ''' accumulated this year; without a 54 balance it keeps its current Total. Example: balances of
    ''' 5000 and 5000, 42 at 200 and 1000 already returned give 5000 + 5000 + 400 − 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim acumulado As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS

                If oCONCEPTO.Capturado Then
                    If oCONCEPTO.Cap1 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap1
                    ElseIf oCONCEPTO.Cap2 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap2
                    ElseIf oCONCEPTO.Cap3 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap3
                    Else
                        oCONCEPTO.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        oCONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (.Item("42").Total * 2) - acumulado
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58 is reset to 0 and then set from a captured Cap1. Otherwise, for workers with
    ''' CategoriaFactor S and a nonzero DVIG, it uses the fixed CuotaSindicalMonto when that is
    ''' nonzero, or else 3% of SueldoDiario per paid day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim toCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try

            Dim prima_ As Double
            Dim sm As Double = gPARAMS02.SalarioMinimoZona

            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    'La cuota sindical y el seguro de grupo no es por 15 dias, por cada registro es una quincena
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then

                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Paid days are DVIG + DPEND − DAUS; for example, SueldoDiario 300 and 15
                        ' days give 300 × 0.03 × 15 = 135.
                        prima_ = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        .Item("58").Total = oTRABAJADOR.SueldoDiario * 0.03 * prima_
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to company keys 009 and 012, CategoriaFactor S and a DNOM of at least 1. A
    ''' captured Cap1 is used; otherwise the charge tops the month's accumulated 58A up to 69, so 40
    ''' already charged gives 29. At or above 69, or when the conditions fail, the Total is left as
    ''' is.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim toCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            With mCONCEPTOS

                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf toCONCEPTOSANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - toCONCEPTOSANUALES.Item("58A").AcumuladoMensual
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same rule as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B with a monthly amount
    ''' of 5: with 2 already charged this month, the charge is 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim toCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            With mCONCEPTOS

                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf toCONCEPTOSANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - toCONCEPTOSANUALES.Item("58B").AcumuladoMensual
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Charges concept 66 only when concept 56 has a nonzero Total and otherwise sets it to 0. The
    ''' charge is a captured Cap1, or the part of PolizaSeguroInfonavit not yet accumulated in the
    ''' bimester, or 0 once that accumulation reaches it. Example: a policy of 30 with 20
    ''' accumulated charges 10.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim toCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try

            With mCONCEPTOS.Item("66")
                If mCONCEPTOS.Item("56").Total <> 0 Then

                    If .Capturado Then
                        .Total = .Cap1
                    ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                    Else
                        .Total = 0
                    End If

                Else
                    .Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim DT As DataTable

            Dim mfechaInicio As Date
            Dim mfechaFin As Date
            Dim dias As Integer = 0
            Dim idias As Integer = 0
            Dim ascfaltas As Integer = 0
            With mCONCEPTOS.Item("DINCAP")

                If .Capturado Then

                    .Total = .Cap1
                Else

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mfechaInicio = mPERIODO.FechaCorteInicial
                        mfechaFin = mPERIODO.FechaCorteFinal
                    Else
                        mfechaInicio = mPERIODO.FechaInicial
                        mfechaFin = mPERIODO.FechaFinal

                    End If


                    ' A last movement inside the window moves the start to that date, so earlier
                    ' rows are not counted.
                    If mTRABAJADOR.FechaUltimoMov >= mfechaInicio And mTRABAJADOR.FechaUltimoMov <= mfechaFin Then
                        mfechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If


                    DT = mTRABAJADOR.GetAusentismos()
                    If Not DT Is Nothing Then

                        Dim rows() As DataRow
                        Dim cause As String
                        cause = "(fecha_ausentismo>=#" & Format(mfechaInicio, "MM/dd/yyyy") & "#)" &
                        " AND (fecha_ausentismo<=#" & Format(mfechaFin, "MM/dd/yyyy") & "#)" &
                        " AND (tipo_ausentismo IN ('I'))"

                        rows = DT.Select(cause)
                        idias = rows.Length

                    End If
                    .Total = idias
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences from the global gdtFALTAS table, matching rows on the worker's key
    ''' in column cve146, unless Cap1 is captured; nothing is computed when PagoVigencia is not NO.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mfechaInicio As Date
            Dim mfechaFin As Date
            Dim faltas As Integer = 0

            With mCONCEPTOS.Item("DIASF")

                If .Capturado Then

                    .Total = .Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mfechaInicio = mPERIODO.FechaCorteInicial
                            mfechaFin = mPERIODO.FechaCorteFinal
                        Else
                            mfechaInicio = mPERIODO.FechaInicial
                            mfechaFin = mPERIODO.FechaFinal

                        End If


                        If mTRABAJADOR.FechaUltimoMov >= mfechaInicio And mTRABAJADOR.FechaUltimoMov <= mfechaFin Then
                            mfechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim rows() As DataRow
                        Dim cause As String


                        ' Single quotes in the key are doubled so that a key containing a quote
                        ' still forms a valid filter string.
                        cause = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        rows = gdtFALTAS.Select(cause)


                        faltas = rows.Length
                        ' Payroll type 1 is limited to 6 counted days: 8 matching rows give 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And faltas > 6 Then faltas = 6
                        .Cap1 = faltas
                        .Total = faltas
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to the days worked excluding vacation days already in DVAC, so DVAC has to be set
    ''' first. A nonzero Cap1 or the captured flag overrides the calculation, and the result is
    ''' clamped at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dias As Integer = 0

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO

        Try

            With mCONCEPTOS


                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then

                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else
                    ''CALCULO DEL DVIG SEGUN LA HOJA DE EXCEL
                    If gPARAMS02.PagoConfianza Then


                        ' With PagoConfianza, a worker whose type is not SA in a month-end period
                        ' is limited to 15 days when the period has at least 15 days and more than
                        ' 15 were worked. Example: 20 days worked and 3 of vacation give 12; 10
                        ' worked and 3 of vacation give 7.
                        If oTRABAJADOR.TipoTrabajador.Trim <> "SA" And oPERIODO.IsMesFin Then
                            If oPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        ''CALCULO DEL DVIG SEGUN LA HOJA DE EXCEL
                        .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                    End If
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates, stores
    ''' the count in DAUS and subtracts it from DVIG with a floor of 0. DVIG therefore has to be set
    ''' first, and a second call would subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS

                'Obtener el periodos completo Del 24/NOV/2003 AL 23/DIC/2003 

                Dim dtAusen As DataTable
                Dim dias_ausen As Integer
                Dim fecha_inicio As Date
                Dim fecha_final As Date

                Dim mes As Integer
                Dim anio As Integer

                mes = CInt(oPERIODO.FechaCorteFinal.Month.ToString) - 1
                anio = CInt(oPERIODO.FechaCorteFinal.Year.ToString)

                If mes <= 0 Then
                    mes = 12
                    anio = anio - 1
                End If

                fecha_inicio = "23/" & CStr(mes) & "/" & CStr(anio)

                fecha_final = "22/" & oPERIODO.FechaCorteFinal.Month.ToString & "/" & oPERIODO.FechaCorteFinal.Year.ToString


                dtAusen = oTRABAJADOR.GetAusentismos()

                If Not dtAusen Is Nothing Then

                    Dim rows() As DataRow
                    Dim cause As String

                    cause = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" &
                            " AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" &
                            " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                    rows = dtAusen.Select(cause)
                    dias_ausen = rows.Length

                End If


                .Item("DAUS").Total = 0
                ' Example: DVIG 15 and 4 matching rows leave DVIG at 11; 20 rows leave it at 0.
                .Item("DAUS").Total = dias_ausen
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay (PERC − DEDU) to whole units and books the difference in REDO, adding it
    ''' to DEDU so that PERC − DEDU equals the rounded TOTA. Example: 1234.56 rounds to 1235, REDO
    ''' is −0.44 and DEDU drops by 0.44; 1234.40 rounds to 1234 with REDO 0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim t As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim r As Double = .Item("TOTA").Total - t
                r = Math.Round(r, 2)
                .Item("REDO").Total = r
                .Item("TOTA").Total = t
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits indemnity concepts 32, 32A and 33 into exempt and taxable parts against one ceiling
    ''' of SalarioMinimoDf × 90 per year of service, filling the exemption in the order 32, 32A, 33.
    ''' It has to run after all three are computed, and it overrides the Exento and Gravado they
    ''' set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            ' Years are rounded with banker's rounding, so 2.5 gives 2 and 3.5 gives 4; 0 years
            ' gives a ceiling of 0, so every positive amount is taxed.
            Dim anios As Integer = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))


            Dim SueldoMinimo As Double = gPARAMS02.SalarioMinimoDf

            Dim Limite As Double = (SueldoMinimo * 90) * anios

            Dim ind_20_65_85 As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Dim indem As Double = mCONCEPTOS.Item("32").Total
            Dim indem_20 As Double = mCONCEPTOS.Item("32A").Total
            Dim prima_anti As Double = mCONCEPTOS.Item("33").Total
            Dim exento_indem As Double = 0
            Dim exento_indem_20 As Double = 0
            Dim exento_prima_anti As Double = 0


            If ind_20_65_85 > 0 Then

                ' Example: SalarioMinimoDf 100 and 3 years give 27000. Totals of 20000, 10000 and
                ' 5000 add to 35000 > 27000, so 32 is exempt for 20000, 32A gets the remaining
                ' 7000, and 33 stays at 0 exempt.
                If ind_20_65_85 <= Limite Then
                    exento_indem = indem
                    exento_indem_20 = indem_20
                    exento_prima_anti = prima_anti

                Else
                    'Indemnizacion FIJO CARGADO EXENTE
                    If indem >= Limite Then
                        ' Once an earlier concept uses up the ceiling, the later ones keep their
                        ' initial exemption of 0.
                        exento_indem = Limite
                    Else
                        exento_indem = indem

                        'INDEMNIZACION 20 DIAS EXENTE
                        If indem_20 >= (Limite - exento_indem) Then
                            exento_indem_20 = Limite - exento_indem
                        Else
                            exento_indem_20 = indem_20

                            'PRIMA DE ANTIGUEDAD EXENTE
                            If prima_anti >= (Limite - exento_indem - exento_indem_20) Then
                                exento_prima_anti = Limite - exento_indem - exento_indem_20
                            Else
                                exento_prima_anti = prima_anti
                            End If
                        End If
                    End If
                End If
            Else

                exento_indem = 0
                exento_indem_20 = 0
                exento_prima_anti = 0

            End If

            mCONCEPTOS.Item("EX32").Total = exento_indem
            mCONCEPTOS.Item("EX32A").Total = exento_indem_20
            mCONCEPTOS.Item("EX33").Total = exento_prima_anti

            mCONCEPTOS.Item("32").Exento = exento_indem
            mCONCEPTOS.Item("32A").Exento = exento_indem_20
            mCONCEPTOS.Item("33").Exento = exento_prima_anti

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function


#End Region

    ''' <summary>
    ''' Runs the full termination calculation in a fixed order over shared collections: day
    ''' counters, earnings, exemptions, applied perceptions and deductions, tax, other deductions,
    ''' provisions and recomputed totals. Steps read what earlier ones wrote, so reordering changes
    ''' results. An exception escaping a step ends the run at the outer Catch, while methods of this
    ''' class that trap their own errors let it continue.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)


        Try

            With Me

                ''''''''''''''''''''''' P R E V I O S 
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day counter runs only for periods whose trimmed Categoria is
                ' SEMANAL.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'OK


                '''''''''''''''''''''  SEPTIMO DIA 
                ' TESIS CON MOVIMIENTO 
                ' TESIS SALARIOS
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '''''''''''''''''''''  A U S E N T I S M O
                '''''''''''''''''''''  T I P O S   D E   F A L T A S
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '''''''''''''''''''''  B O N O S 
                '''''''''''''''''''''  C O M I S I O N E S

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '''''''''''''''''''''  H O R A S   E X T R A

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                '''''''''''''''''''''' OTRAS PERCEPCIONES 
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The vacation proportion runs before the vacation premium so concept 21 can
                ' inherit 20A's day count and captured flag.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Aguinaldo and the indemnity concepts 32, 32A and 33 are computed before
                ' c_EXENTOS_INDEMNIZACION_, which needs their final Totals.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' Savings-fund concept 42 is computed with the F flag before the fund liquidations
                ' that add its Total.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' p_44 assigns EX44 and p_44A adds to it, so this order has to be kept.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Interes caja antes de cajaahorro
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


                '''''''''''''''''' A J U S T E S************ ES POSIBLE QUE NO HAYA SUFICIENTE NETO EN ALGUN DIA DE PAGO BD34. 
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '''''''''''''''''''''''''''''''''''''''''''''''
                '''P A C H A R O L A   P E R C E P C I O N
                ''' A G R E G A   P R E S T A M O S 
                ' CREDITOS con icapturar
                ' BONOS
                '''''''''''''''''''''''''''''''''''''''''''''''

                '''''''''' A P L I C A   P E R C E P C I O N Y   D E D U C C I O N 
                ''' Osea que se ejegue en el Otras Percepciones
                ''' Osea que se ejegue en el Otras Deducciones
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' Perceptions are totalled after fnAplicaPercepciones posts any applied extras,
                ' and then exemptions and the taxable base are recomputed before tax.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '''''''''''''''''''''''''''''''''''''''''''''''''
                '''P A C H A R O L A   D E D U C C I O N
                ''' A G R E G A   P R E S T A M O S 
                ' CREDITOS con icapturar
                ' BONOS

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


                ' Balances and deductions, including loans according to LiqPrestamos, are applied
                ' before tax. Projection mode 1 or 3 uses d_51_ISPT_ProyectaSUBSMen_FIN and mode 2
                ' uses d_51_ISPT_Proyecta; any other value computes no tax here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 '1 Mensual , 2 Quincenal

                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Case 2

                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Case 3

                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' VALES
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Infonavit credit and housing insurance run only when DVIG is positive;
                ' d_66_SEGURO_VIVIENDA_FIN_ charges only when concept 56, which the credit step
                ' may set, is nonzero.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                'Sindicalizados
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'Comedor
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Seguro de vivienda
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If


                ' Provisions are computed after all earnings and deductions have been posted.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '''''ESTO SIGUE PARA EL FINIQUITO 07/ABRIL/2009
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '''''3.0.12.0
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Perceptions are totalled again, and deductions are summed after every deduction
                ' has been posted, before the final pay and percentage steps.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
