' Calculates payroll earning concepts for one worker and period: each method reads the captured
' inputs (Cap1 to Cap3, Capturado) of one concept entry, sets its Total and splits that Total into
' Exento and Gravado. The PGR1 and EXEN entries are shared running totals that the methods add to
' with +=, so calling a method twice for the same worker counts its amount twice. DVAC carries
' vacation days between p_20_VACACIONES_, p_20A_VAC_NO_DISF_ and the vacation premium, and the
' premium also reads the 20 and 20A totals, so the vacation methods must run before
' p_21_PRIMA_VACACIONAL_. Exempt caps come from GetSalarioMinimo_ and gPARAMS02 settings, and the
' premium's yearly cap also uses accumulated annual concepts when that collection is passed.
' Results come back only through the concept entries: each method catches its own exceptions and
' shows them in a message box, and none returns a value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the taxable amount from Cap1 and the exempt amount from Cap2 as captured, with no
    ''' rates applied; the guards only skip zeros, which leave the locals at their default 0. For
    ''' example, Cap1 800 and Cap2 200 give a Total of 1000, PGR1 +800 and EXEN +200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xGRAV As Double
        Dim xEXEN As Double
        Try
            tmCONCEPTOS = mCONCEPTOS
            If tmCONCEPTOS.Item("14").Cap1 <> 0 Then xGRAV = tmCONCEPTOS.Item("14").Cap1
            If tmCONCEPTOS.Item("14").Cap2 <> 0 Then xEXEN = tmCONCEPTOS.Item("14").Cap2
            tmCONCEPTOS.Item("14").Total = xGRAV + xEXEN
            tmCONCEPTOS.Item("PGR1").Total += xGRAV
            tmCONCEPTOS.Item("EXEN").Total += xEXEN
            tmCONCEPTOS.Item("14").Exento = xEXEN
            tmCONCEPTOS.Item("14").Gravado = xGRAV
        Catch ex As Exception
            ' Any exception in the body is shown in a message box and swallowed, so running totals
            ' already updated before the failure stay changed and the caller sees no error.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage: 3 shifts at a wage of 400 give 3 × 800 = 2400. The
    ''' whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            tmCONCEPTOS = mCONCEPTOS
            ' Both branches apply the same formula. When Capturado is set, a zero Cap1 explicitly
            ' gives a Total of 0; when it is not set, Cap1 is used as found.
            If tmCONCEPTOS.Item("15").Capturado Then
                If tmCONCEPTOS.Item("15").Cap1 <> 0 Then
                    tmCONCEPTOS.Item("15").Total = tmCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else : tmCONCEPTOS.Item("15").Total = 0
                End If
            Else
                tmCONCEPTOS.Item("15").Total = tmCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("15").Total
            ' Exento is cleared before Gravado is derived, so Gravado always equals Total here.
            tmCONCEPTOS.Item("15").Exento = 0
            tmCONCEPTOS.Item("15").Gravado = tmCONCEPTOS.Item("15").Total - tmCONCEPTOS.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines a day count with a flat amount: Cap1 days times the daily wage, plus Cap2. For
    ''' example, 2 days at 400 plus 150 gives 950, all of it taxable and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tmCONCEPTOS = mCONCEPTOS
            tmCONCEPTOS.Item("16").Total = (tmCONCEPTOS.Item("16").Cap1 * tTRABAJADOR.SueldoDiario) + tmCONCEPTOS.Item("16").Cap2
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("16").Total
            tmCONCEPTOS.Item("16").Exento = 0
            tmCONCEPTOS.Item("16").Gravado = tmCONCEPTOS.Item("16").Total - tmCONCEPTOS.Item("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as a ready amount with no wage factor; the whole amount is taxable and goes into
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tmCONCEPTOS = mCONCEPTOS
            tmCONCEPTOS.Item("16A").Total = (tmCONCEPTOS.Item("16A").Cap1)
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("16A").Total
            tmCONCEPTOS.Item("16A").Exento = 0
            tmCONCEPTOS.Item("16A").Gravado = tmCONCEPTOS.Item("16A").Total - tmCONCEPTOS.Item("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_16A_EVENTOS_ but on entry 16B: Cap1 is taken as the amount, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tmCONCEPTOS = mCONCEPTOS
            tmCONCEPTOS.Item("16B").Total = (tmCONCEPTOS.Item("16B").Cap1)
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("16B").Total
            tmCONCEPTOS.Item("16B").Exento = 0
            tmCONCEPTOS.Item("16B").Gravado = tmCONCEPTOS.Item("16B").Total - tmCONCEPTOS.Item("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus the flat Cap2, then works out the exempt part
    ''' from the minimum wage.
    ''' </summary>
    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Dim xSalarioMinimo As Double
        Dim tPERIODO As CLS_PERIODO
        Try
            tTRABAJADOR = mTRABAJADOR
            tmCONCEPTOS = mCONCEPTOS
            tPERIODO = mPERIODO
            ' The minimum wage comes from GetSalarioMinimo_ for this worker and period and is used
            ' only for the exempt cap below.
            xSalarioMinimo = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO), Double)
            ' For example, Cap1 1, a wage of 1200 and Cap2 0 give 2400, the figure the example
            ' below starts from.
            tmCONCEPTOS.Item("17").Total = (tmCONCEPTOS.Item("17").Cap1 * tTRABAJADOR.SueldoDiario * 2) + tmCONCEPTOS.Item("17").Cap2
            ' PGR1 receives the full Total, exempt part included, before the split is known; the
            ' prima dominical methods instead add only the excess over their cap.
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("17").Total
            tmCONCEPTOS.Item("17").Exento = 0
            ' The exempt cap is 5 minimum wages below 2 days and 10 minimum wages from 2 days up.
            ' Half the total is exempt, limited to that cap. For example, with 1 day, a
            ' wage of 1200 and a minimum wage of 100: total 2400, half 1200 > 500, so 500 is
            ' exempt and 1900 is taxable.
            If tmCONCEPTOS.Item("17").Cap1 < 2 Then
                If tmCONCEPTOS.Item("17").Total / 2 > xSalarioMinimo * 5 Then
                    tmCONCEPTOS.Item("17").Exento = xSalarioMinimo * 5
                Else
                    tmCONCEPTOS.Item("17").Exento = tmCONCEPTOS.Item("17").Total / 2
                End If
            Else
                If tmCONCEPTOS.Item("17").Total / 2 > xSalarioMinimo * 10 Then
                    tmCONCEPTOS.Item("17").Exento = xSalarioMinimo * 10
                Else
                    tmCONCEPTOS.Item("17").Exento = tmCONCEPTOS.Item("17").Total / 2
                End If
            End If

            ' Gravado is whatever remains after the capped exempt part, so Exento plus Gravado
            ' always equals Total.
            tmCONCEPTOS.Item("17").Gravado = tmCONCEPTOS.Item("17").Total - tmCONCEPTOS.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days × daily wage × gPARAMS02.PrimaDominical and exempts up
    ''' to one minimum wage per day. The exempt part is kept in EX19 and added to EXEN at the end.
    ''' Only a captured entry is processed; otherwise the entry's fields are left as they are.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xSalarioMinimo As Double
        Dim tPERIODO As CLS_PERIODO
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tPERIODO = mPERIODO
            tmCONCEPTOS = mCONCEPTOS
            If tmCONCEPTOS.Item("19").Capturado Then
                ' The Cap2 test accepts every value, so this branch is taken whenever Cap1 is
                ' zero, with Cap2 supplying the day count. No worker exclusions or day limit apply
                ' here.
                If (tmCONCEPTOS.Item("19").Cap1 = 0 And (tmCONCEPTOS.Item("19").Cap2 <> 0 Or tmCONCEPTOS.Item("19").Cap2 = 0)) Then
                    ' For example, Cap2 2, a wage of 500 and PrimaDominical 0.25 give 250. With a
                    ' minimum wage of 100 the cap is 200, so 200 is exempt and 50 goes to PGR1 as
                    ' taxable.
                    tmCONCEPTOS.Item("19").Total = (tmCONCEPTOS.Item("19").Cap2 * tTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                    xSalarioMinimo = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO), Double)
                    If tmCONCEPTOS.Item("19").Total > (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap2) Then
                        tmCONCEPTOS.Item("EX19").Total = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap2)
                        tmCONCEPTOS.Item("PGR1").Total += (tmCONCEPTOS.Item("19").Total - (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap2))
                        tmCONCEPTOS.Item("19").Exento = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap2)
                        tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                    Else
                        ' At or under the cap the whole premium is exempt and PGR1 is not touched.
                        tmCONCEPTOS.Item("EX19").Total = tmCONCEPTOS.Item("19").Total
                        tmCONCEPTOS.Item("19").Exento = tmCONCEPTOS.Item("19").Total
                        tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                    End If
                Else
                    If tmCONCEPTOS.Item("19").Cap1 <> 0 Then
                        ' Each gPARAMS02 list is searched for the trimmed key wrapped in commas,
                        ' so a list needs a leading and a trailing comma to match its first and
                        ' last keys: ",A,B," matches B but "A,B" does not. A match leaves the
                        ' function at once, which also skips the EXEN addition at the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & tTRABAJADOR.TipoTrabajador.Trim & ",", CompareMethod.Binary) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & tTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & tTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) Then Exit Function
                        ' Only the exact upper-case text DOMINGO, after trimming, counts as a
                        ' Sunday rest day; it exits the same way as the lists above.
                        If tTRABAJADOR.Descanso1.Trim = "DOMINGO" Or tTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        tmCONCEPTOS.Item("19").Total = (tmCONCEPTOS.Item("19").Cap1 * tTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        xSalarioMinimo = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO), Double)
                        ' Cap1 is clamped to 2 after Total is computed, so the premium pays every
                        ' captured day while the exempt cap counts at most 2. For example, 3 days
                        ' at 500 with a factor of 0.25 give 375; with a minimum wage of 100 the
                        ' cap is 200, leaving 175 taxable. The clamp also overwrites the stored
                        ' Cap1.
                        If tmCONCEPTOS.Item("19").Cap1 > 2 Then tmCONCEPTOS.Item("19").Cap1 = 2
                        If tmCONCEPTOS.Item("19").Total > (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1) Then
                            tmCONCEPTOS.Item("EX19").Total = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1)
                            tmCONCEPTOS.Item("PGR1").Total += (tmCONCEPTOS.Item("19").Total - (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1))
                            tmCONCEPTOS.Item("19").Exento = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1)
                            tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                        Else
                            tmCONCEPTOS.Item("EX19").Total = tmCONCEPTOS.Item("19").Total
                            tmCONCEPTOS.Item("19").Exento = tmCONCEPTOS.Item("19").Total
                            tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If
            End If
            ' EX19 is assigned, not accumulated, in the branches above. When none of them runs,
            ' whatever EX19 already holds is still added to EXEN.
            tmCONCEPTOS.Item("EXEN").Total += tmCONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A variant of the Sunday premium with no worker exclusions, no 2-day limit and no use of
    ''' Cap2: Cap1 alone sets the days, and the cap is one minimum wage per day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xSalarioMinimo As Double
        Dim tPERIODO As CLS_PERIODO
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tPERIODO = mPERIODO
            tmCONCEPTOS = mCONCEPTOS
            ' The outer test lets a captured entry with a zero Cap1 through, but the inner test
            ' then skips it, so only a non-zero Cap1 produces a premium.
            If tmCONCEPTOS.Item("19").Cap1 <> 0 Or tmCONCEPTOS.Item("19").Capturado Then
                If tmCONCEPTOS.Item("19").Cap1 <> 0 Then
                    tmCONCEPTOS.Item("19").Total = (tmCONCEPTOS.Item("19").Cap1 * tTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                    xSalarioMinimo = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO), Double)
                    If tmCONCEPTOS.Item("19").Total > (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1) Then
                        tmCONCEPTOS.Item("EX19").Total = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1)
                        tmCONCEPTOS.Item("PGR1").Total += (tmCONCEPTOS.Item("19").Total - (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1))
                        tmCONCEPTOS.Item("19").Exento = (xSalarioMinimo * tmCONCEPTOS.Item("19").Cap1)
                        tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                    Else
                        tmCONCEPTOS.Item("EX19").Total = tmCONCEPTOS.Item("19").Total
                        tmCONCEPTOS.Item("19").Exento = tmCONCEPTOS.Item("19").Total
                        tmCONCEPTOS.Item("19").Gravado = tmCONCEPTOS.Item("19").Total - tmCONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
            tmCONCEPTOS.Item("EXEN").Total += tmCONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Prices vacation days at the daily wage, taking the day count from the first non-zero of
    ''' Cap1, Cap2 and Cap3, and falling back to the DVAC entry's Total when all three are zero. The
    ''' amount is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tTRABAJADOR = mTRABAJADOR
            tmCONCEPTOS = mCONCEPTOS
            If tmCONCEPTOS.Item("20").Cap1 <> 0 Then
                tmCONCEPTOS.Item("20").Total = (tmCONCEPTOS.Item("20").Cap1 * tTRABAJADOR.SueldoDiario)
                ' Only the Cap1 path records the days into DVAC, both as Cap1 and as Total; the
                ' Cap2 and Cap3 paths leave DVAC untouched.
                tmCONCEPTOS.Item("DVAC").Cap1 = tmCONCEPTOS.Item("20").Cap1
                tmCONCEPTOS.Item("DVAC").Total = tmCONCEPTOS.Item("DVAC").Cap1
            ElseIf tmCONCEPTOS.Item("20").Cap2 <> 0 Then
                tmCONCEPTOS.Item("20").Total = (tmCONCEPTOS.Item("20").Cap2 * mTRABAJADOR.SueldoDiario)
            ElseIf tmCONCEPTOS.Item("20").Cap3 <> 0 Then
                tmCONCEPTOS.Item("20").Total = (tmCONCEPTOS.Item("20").Cap3 * mTRABAJADOR.SueldoDiario)
            Else
                ' In the fallback, the DVAC days are written back into Cap1 so that
                ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ can add them to the 20A days. With DVAC at
                ' zero or below, Total keeps its previous value.
                If tmCONCEPTOS.Item("DVAC").Total > 0 Then
                    tmCONCEPTOS.Item("20").Total = tTRABAJADOR.SueldoDiario * tmCONCEPTOS.Item("DVAC").Total
                    tmCONCEPTOS.Item("20").Cap1 = tmCONCEPTOS.Item("DVAC").Total
                End If
            End If
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("20").Total
            tmCONCEPTOS.Item("20").Exento = 0
            tmCONCEPTOS.Item("20").Gravado = tmCONCEPTOS.Item("20").Total - tmCONCEPTOS.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices vacation days as p_20_VACACIONES_ does, but a captured entry uses only Cap1, and an
    ''' uncaptured one always takes its days from DVAC's Total, zero included.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            tmCONCEPTOS = mCONCEPTOS
            If tmCONCEPTOS.Item("20A").Capturado Then
                If tmCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    tmCONCEPTOS.Item("20A").Total = tmCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    tmCONCEPTOS.Item("DVAC").Cap1 = tmCONCEPTOS.Item("20A").Cap1
                Else
                    tmCONCEPTOS.Item("20A").Total = 0
                    ' A captured zero still copies 0 into DVAC's Cap1, clearing any day count
                    ' stored there.
                    tmCONCEPTOS.Item("DVAC").Cap1 = tmCONCEPTOS.Item("20A").Cap1
                End If
            Else
                ' For example, a DVAC Total of 6 and a wage of 400 give 2400, and Cap1 becomes 6
                ' for the vacation premium.
                tmCONCEPTOS.Item("20A").Total = mTRABAJADOR.SueldoDiario * tmCONCEPTOS.Item("DVAC").Total
                tmCONCEPTOS.Item("20A").Cap1 = tmCONCEPTOS.Item("DVAC").Total
            End If
            tmCONCEPTOS.Item("PGR1").Total += tmCONCEPTOS.Item("20A").Total
            tmCONCEPTOS.Item("20A").Exento = 0
            tmCONCEPTOS.Item("20A").Gravado = tmCONCEPTOS.Item("20A").Total - tmCONCEPTOS.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks the vacation premium method from gPARAMS02.TipoPrimaVacacional: P for proportional, A
    ''' for anniversary. Any other value computes nothing and leaves concept 21 and EX21 unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Dim tPERIODO As CLS_PERIODO
        Try
            tmCONCEPTOS = mCONCEPTOS
            tTRABAJADOR = mTRABAJADOR
            tPERIODO = mPERIODO
            tmCONCEPTOSANUALES = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(tTRABAJADOR, tPERIODO, tmCONCEPTOS, tmCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(tTRABAJADOR, tPERIODO, tmCONCEPTOS, tmCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium and exempts it up to 15 minimum wages per year, held in xSMGA.
    ''' When the annual collection is present, the allowance left this year is the cap minus EX21's
    ''' AcumuladoAnual; without it, the full 15 minimum wages apply. This method never adds EX21
    ''' into EXEN, and it adds to PGR1 only in the path without annual figures.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xSMGA As Double
        Dim tPERIODO As CLS_PERIODO
        Dim xEXEN As Double
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            tmCONCEPTOS = mCONCEPTOS
            tTRABAJADOR = mTRABAJADOR
            tPERIODO = mPERIODO
            tmCONCEPTOSANUALES = mCONCEPTOSANUALES
            ' For example, a minimum wage of 100 gives xSMGA = 1500.
            xSMGA = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO) * 15, Double)
            ' Captured input is read in this order: Cap1 as days at 25% of the daily wage, Cap2 as
            ' a fixed amount, Cap3 as a percentage of the vacation pay in 20 and 20A. If all three
            ' are zero, the premium is 0.
            If tmCONCEPTOS.Item("21").Capturado Then
                If tmCONCEPTOS.Item("21").Cap1 <> 0 Then
                    tmCONCEPTOS.Item("21").Total = tmCONCEPTOS.Item("21").Cap1 * tTRABAJADOR.SueldoDiario * 0.25
                ElseIf tmCONCEPTOS.Item("21").Cap2 <> 0 Then
                    tmCONCEPTOS.Item("21").Total = tmCONCEPTOS.Item("21").Cap2
                ElseIf tmCONCEPTOS.Item("21").Cap3 <> 0 Then
                    ' For example, Cap3 30 with 20 and 20A totals of 2000 and 400 gives 2400 ×
                    ' 0.30 = 720.
                    tmCONCEPTOS.Item("21").Total = (tmCONCEPTOS.Item("20").Total + tmCONCEPTOS.Item("20A").Total) * (tmCONCEPTOS.Item("21").Cap3 / 100)
                Else : tmCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' When the entry is not captured, the premium is 25% of both vacation amounts, so
                ' p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ must have run first for this period.
                ' Cap1 keeps their combined days.
                tmCONCEPTOS.Item("21").Total = (tmCONCEPTOS.Item("20").Total + tmCONCEPTOS.Item("20A").Total) * 0.25
                tmCONCEPTOS.Item("21").Cap1 = tmCONCEPTOS.Item("20").Cap1 + tmCONCEPTOS.Item("20A").Cap1
            End If

            If tmCONCEPTOSANUALES IsNot Nothing Then
                With tmCONCEPTOSANUALES.Item("EX21")
                    ' At the first period of the year the whole allowance is available, regardless
                    ' of the stored accumulation.
                    If tPERIODO.IsAnioInicio Then
                        xEXEN = xSMGA
                    Else
                        ' Equal values are detected by comparing their text forms. Otherwise the
                        ' difference is kept, which may be negative and is floored at 0 below:
                        ' xSMGA 1500 with 1200 accumulated leaves 300.
                        If xSMGA.ToString = .AcumuladoAnual.ToString Then xEXEN = 0 Else xEXEN = xSMGA - .AcumuladoAnual
                    End If
                End With

                If xEXEN < 0 Then xEXEN = 0
                ' With 300 left and a premium of 1000, 300 is exempt and 700 taxable; with a
                ' premium of 200, all 200 is exempt.
                If xEXEN > tmCONCEPTOS.Item("21").Total Then
                    tmCONCEPTOS.Item("EX21").Total = tmCONCEPTOS.Item("21").Total
                    tmCONCEPTOS.Item("21").Exento = tmCONCEPTOS.Item("21").Total
                    tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                Else
                    If xEXEN > 0 Then
                        tmCONCEPTOS.Item("EX21").Total = xEXEN
                        tmCONCEPTOS.Item("21").Exento = xEXEN
                        tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                    Else
                        ' When no allowance is left, 0.01 is still recorded as exempt and in EX21,
                        ' while Gravado takes the whole Total rather than Total less Exento.
                        tmCONCEPTOS.Item("EX21").Total = 0.01
                        tmCONCEPTOS.Item("21").Exento = 0.01
                        tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total
                    End If
                End If

            Else
                ' Without annual figures, the cap is the full xSMGA for this period alone, and
                ' only the excess over it is added to PGR1: a premium of 2000 against 1500 adds
                ' 500.
                If tmCONCEPTOS.Item("21").Total > xSMGA And tmCONCEPTOS.Item("21").Total > 0 Then
                    tmCONCEPTOS.Item("EX21").Total = xSMGA
                    tmCONCEPTOS.Item("PGR1").Total += (tmCONCEPTOS.Item("21").Total - xSMGA)
                    tmCONCEPTOS.Item("21").Total = tmCONCEPTOS.Item("21").Total
                    tmCONCEPTOS.Item("21").Exento = xSMGA
                    tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                Else
                    tmCONCEPTOS.Item("EX21").Total = tmCONCEPTOS.Item("21").Total
                    tmCONCEPTOS.Item("21").Exento = tmCONCEPTOS.Item("21").Total
                    tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays the vacation premium once a year, in the period whose date window contains the worker's
    ''' anniversary, using days and a percentage looked up by seniority in dbTIPOSINTEGRACION. The
    ''' exempt part follows the same yearly allowance of 15 minimum wages as the proportional
    ''' method, and EX21 is added to EXEN at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim tmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tmCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xSMGA As Double
        Dim tPERIODO As CLS_PERIODO
        Dim xANIOS As Double
        Dim xFechaPeriodoIni As Date
        Dim xFechaPeriodoFin As Date
        Dim xPermiteCalcular As Boolean = False
        Dim xFechaAniversario As Date
        Dim xFechaAniversarioStr As String
        Dim xACUMULADOACTUAL As Double
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Dim DiasVacaciones As Integer = 0
        Dim PorcentajePrima As Integer = 0
        Try
            tmCONCEPTOS = mCONCEPTOS
            tTRABAJADOR = mTRABAJADOR
            tPERIODO = mPERIODO
            tmCONCEPTOSANUALES = mCONCEPTOSANUALES
            xSMGA = CType(GetSalarioMinimo_(tTRABAJADOR, tPERIODO) * 15, Double)
            ' CDate("00:00:00") is midnight of the default date, so a FechaIngreso with that value
            ' counts as unset and FechaAlta is used instead.
            xFechaAniversario = CType(IIf(tTRABAJADOR.FechaIngreso = CDate("00:00:00"), tTRABAJADOR.FechaAlta, tTRABAJADOR.FechaIngreso), Date)

            ' A 29 February start is moved to 28 February when the period's year is not a leap
            ' year, so the anniversary text built below forms a valid date.
            If Not tPERIODO.IsBisiesto And xFechaAniversario.Day.ToString = "29" And xFechaAniversario.Month.ToString = "2" Then
                xFechaAniversario = xFechaAniversario.AddDays(-1)
            End If

            ' The anniversary in the period's year is built as day/month/year text and later
            ' parsed by CDate, which reads it in the current culture's date order.
            xFechaAniversarioStr = xFechaAniversario.Day.ToString & "/" & xFechaAniversario.Month.ToString & "/" & tPERIODO.Ejercicio.ToString.Trim


            ' PA uses the period's own dates as the window and always allows the calculation.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                xFechaPeriodoIni = tPERIODO.FechaInicial
                xFechaPeriodoFin = tPERIODO.FechaFinal
                xPermiteCalcular = True
            End If
            ' IM and FM widen the window to the whole accumulation month, from day 1 to Dias_Mes.
            ' They allow the calculation only in the month's first period (IM) or last period
            ' (FM). Any other setting leaves xPermiteCalcular False, so nothing is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                xFechaPeriodoIni = CDate("1" & "/" & tPERIODO.MesAcumula & "/" & tPERIODO.Ejercicio)
                xFechaPeriodoFin = CDate(tPERIODO.Dias_Mes & "/" & tPERIODO.MesAcumula & "/" & tPERIODO.Ejercicio)
                If tPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then xPermiteCalcular = True
                If tPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then xPermiteCalcular = True
            End If

            ' The worker's own days and percentage are the defaults, kept when the seniority
            ' lookup finds no row.
            DiasVacaciones = tTRABAJADOR.f_vaca
            PorcentajePrima = tTRABAJADOR.f_pvaca

            ' Requires a hire date before the window start and this year's anniversary inside the
            ' window, both ends included. As a result, a worker is never paid in the window where
            ' the hire date itself falls.
            If xPermiteCalcular = True And xFechaAniversario < xFechaPeriodoIni And xFechaPeriodoIni <= CDate(xFechaAniversarioStr) And xFechaPeriodoFin >= CDate(xFechaAniversarioStr) Then
                ' Seniority counts the days from the hire date to two months before the period
                ' start, divides by 365, truncates and adds 1. For example, a hire date 8 years
                ' and 10 months before the start becomes 8 years and 8 months, about 8.7, so 8 + 1
                ' = 9.
                xANIOS = DateDiff(DateInterval.Day, xFechaAniversario, tPERIODO.FechaInicial.AddMonths(-2)) / 365
                xANIOS = Convert.ToDouble(Decimal.Truncate(xANIOS))
                xANIOS = xANIOS + 1
                Dim ResultadoAntig() As DataRow
                ' Rows are matched on the worker type, with single quotes doubled for the filter,
                ' and on antiguedad compared as text to xANIOS. Only the first match is used.
                ResultadoAntig = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xANIOS & "'")
                If ResultadoAntig.Length > 0 Then
                    DiasVacaciones = ResultadoAntig(0).Item("dias_vacaciones")
                    PorcentajePrima = ResultadoAntig(0).Item("porcentaje_prima")
                End If
                ' For example, 12 days, a wage of 500 and 25 percent give 1500, and Cap1 records
                ' the 12 days.
                tmCONCEPTOS.Item("21").Total = DiasVacaciones * tTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                tmCONCEPTOS.Item("21").Cap1 = DiasVacaciones
                If tmCONCEPTOSANUALES IsNot Nothing Then
                    With tmCONCEPTOSANUALES.Item("EX21")
                        If tPERIODO.IsAnioInicio Then
                            xACUMULADOACTUAL = xSMGA
                        Else
                            ' Unlike the proportional method there is no text comparison: the
                            ' difference is taken directly and floored at 0 on the next line.
                            xACUMULADOACTUAL = xSMGA - .AcumuladoAnual
                        End If
                    End With
                    If xACUMULADOACTUAL < 0 Then xACUMULADOACTUAL = 0
                    If xACUMULADOACTUAL > tmCONCEPTOS.Item("21").Total Then
                        tmCONCEPTOS.Item("EX21").Total = tmCONCEPTOS.Item("21").Total
                        tmCONCEPTOS.Item("21").Exento = tmCONCEPTOS.Item("21").Total
                        tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                    Else
                        If xACUMULADOACTUAL > 0 Then
                            tmCONCEPTOS.Item("EX21").Total = xACUMULADOACTUAL
                            tmCONCEPTOS.Item("21").Exento = xACUMULADOACTUAL
                            tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                        Else
                            tmCONCEPTOS.Item("EX21").Total = 0.01
                            tmCONCEPTOS.Item("21").Exento = 0.01
                            tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total
                        End If
                    End If
                Else
                    ' As in the proportional method, without annual figures the excess over xSMGA
                    ' goes to PGR1.
                    If tmCONCEPTOS.Item("21").Total > xSMGA And tmCONCEPTOS.Item("21").Total > 0 Then
                        tmCONCEPTOS.Item("EX21").Total = xSMGA
                        tmCONCEPTOS.Item("PGR1").Total += (tmCONCEPTOS.Item("21").Total - xSMGA)
                        tmCONCEPTOS.Item("21").Exento = xSMGA
                        tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                    Else
                        tmCONCEPTOS.Item("EX21").Total = tmCONCEPTOS.Item("21").Total
                        tmCONCEPTOS.Item("21").Exento = tmCONCEPTOS.Item("21").Total
                        tmCONCEPTOS.Item("21").Gravado = tmCONCEPTOS.Item("21").Total - tmCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' This runs even when the window check fails, in which case it adds whatever EX21
            ' already held.
            tmCONCEPTOS.Item("EXEN").Total += tmCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

End Class
