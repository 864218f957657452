' Payroll formulas, part of a class implementing I_FORMULARIO. Each method reads a worker, a
' period and a collection of concepts keyed by code, and works out a concept's Total from its
' captured inputs (Capturado, Cap1, Cap2, Cap3) and the daily salary. It then splits that Total
' into Exento and Gravado and adds amounts into running totals such as PGR1, EXEN and the
' EX10/EX17/EX18/EX19 concepts. The methods share that collection and the global parameters, so
' call order matters: 10C reads the exempt parts of 10, 17 and 18, 20 reads DVAC, and 20A marks 21
' as captured. Every error is caught and shown in a message box, and the concept may be left
' partly updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.DATA
Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lCONCEPTOS("10C").Capturado Then
                ' Cap1 is a count of units, each paid at twice a seventh of the daily salary. For
                ' example, Cap1 = 3 with SueldoDiario = 700 gives 3 * 100 * 2 = 600.
                lCONCEPTOS("10C").Total = lCONCEPTOS("10C").Cap1 * (lTRABAJADOR.SueldoDiario / 7) * 2
                lCONCEPTOS("10C").Exento = 0
                lCONCEPTOS("10C").Gravado = 0

                Dim mSalarioMinimo As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
                ' The exempt cap is five minimum salaries. With a minimum of 200 the cap is 1000,
                ' so a Total of 600 halves to 300, which is under the cap: Exento 300 and Gravado
                ' 300.
                Dim mTopeHorasExtras As Double = mSalarioMinimo * 5

                If lCONCEPTOS("10C").Total <> 0 Then
                    ' A worker at or below the minimum salary has the whole amount exempt, and the
                    ' check against 10, 17 and 18 below is skipped.
                    If lTRABAJADOR.SueldoDiario <= mSalarioMinimo Then
                        lCONCEPTOS("10C").Exento = lCONCEPTOS("10C").Total
                        lCONCEPTOS("10C").Gravado = 0
                    Else
                        'no son aptas 2 veces
                        If lCONCEPTOS("10C").Total / 2 <= mTopeHorasExtras Then
                            lCONCEPTOS("10C").Exento = lCONCEPTOS("10C").Total / 2
                            lCONCEPTOS("10C").Gravado = lCONCEPTOS("10C").Total / 2
                        Else
                            lCONCEPTOS("10C").Exento = mTopeHorasExtras
                            lCONCEPTOS("10C").Gravado = lCONCEPTOS("10C").Total - mTopeHorasExtras
                        End If

                        Dim Limite As Double = lCONCEPTOS("10").Exento + lCONCEPTOS("17").Exento + lCONCEPTOS("18").Exento
                        If Limite > mTopeHorasExtras Then
                            ' When the exempt parts of 10, 17 and 18 already exceed the cap, 10C
                            ' is wholly taxable. Those concepts must therefore be calculated before
                            ' this one, so that their Exento values are current.
                            lCONCEPTOS("10C").Exento = 0
                            lCONCEPTOS("10C").Gravado = lCONCEPTOS("10C").Total
                        End If

                    End If
                    ' These use +=, so each call adds 10C's exempt part again. The method must run
                    ' once per calculation pass, after EX10 and EXEN have been reset.
                    lCONCEPTOS("EX10").Total += lCONCEPTOS("10C").Exento
                    lCONCEPTOS("EXEN").Total += lCONCEPTOS("10C").Exento
                End If


            End If


        Catch ex As Exception
            ' The error is only shown, not rethrown. Any concepts already written above keep their
            ' new values and the caller carries on.
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' When the concept is not captured, Total keeps whatever value it already had. That
            ' value is still added to PGR1, and all of it is taxable.
            If lCONCEPTOS("12").Capturado = True Then lCONCEPTOS("12").Total = lCONCEPTOS("12").Cap1
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("12").Total

            lCONCEPTOS("12").Exento = 0
            lCONCEPTOS("12").Gravado = lCONCEPTOS("12").Total - lCONCEPTOS("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim FDVACAC As Double = 0
            Dim FDVACCP As Double = 0

            Dim lAplicaComp As Boolean = False

            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO
                Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim SalMinDF As Double = gPARAMS02.SalarioMinimoDf

                Dim lDiasPeriodo As Integer = lPERIODO.Dias 'dias del periodo

                Dim lMonto As Double = 0

                Dim mTotal As Double

                ' Total is reset to zero first. If the worker's company is not in the list, or an
                ' exclusion below exits early, 13 stays at zero and Exento/Gravado are left as
                ' they were.
                .Item("13").Total = lMonto

                If lTRABAJADOR.ClaveCompania.Trim = "001" Or lTRABAJADOR.ClaveCompania.Trim = "002" Or lTRABAJADOR.ClaveCompania.Trim = "003" Or lTRABAJADOR.ClaveCompania.Trim = "004" Or lTRABAJADOR.ClaveCompania.Trim = "005" Then
                    ' Capture decides the path. A nonzero Cap1 is used as the amount. A zero Cap1
                    ' with Cap3 = 1 asks for the computed amount. Any other captured state pays
                    ' zero. An uncaptured concept is always computed.
                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            lMonto = mCONCEPTOS("13").Total
                        Else
                            If mCONCEPTOS("13").Cap3 = 1 Then
                                lAplicaComp = True
                            Else
                                lMonto = 0
                                mCONCEPTOS("13").Total = lMonto
                            End If
                        End If
                    Else
                        lAplicaComp = True
                    End If
                    If lAplicaComp Then
                        Dim Drw() As DataRow
                        ' Single quotes in the worker key are doubled so the key cannot break the
                        ' DataTable filter expression.
                        Drw = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim Ej As Boolean = False
                        If Drw.Length > 0 Then
                            ' A missing row or a DBNull COMP_EJECUTIVA both count as not eligible.
                            Ej = IIf(IsDBNull(Drw(0).Item("COMP_EJECUTIVA")) = False, Drw(0).Item("COMP_EJECUTIVA"), False)
                        End If
                        If Ej = True Then
                            ' The configured list has its spaces stripped and is wrapped in
                            ' commas, so only a whole entry matches. With Option Strict Off, a
                            ' nonzero InStr position counts as True. A match exits before Exento
                            ' and Gravado are written.
                            If lTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                Exit Function
                            End If
                            If lTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & lTRABAJADOR.ClavePuesto.Trim & ",") Then
                                Exit Function
                            End If
                            mTotal = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total)
                            FDVACCP = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            FDVACAC = .Item("DAUS").Total 'DIAS NO LABORADOS
                            ' The day base is DVIG plus DVAC, DIASC and DPEND, minus the absent
                            ' days in DAUS, plus DIASO. A negative result is floored to zero just
                            ' below.
                            mTotal = (.Item("DVIG").Total + FDVACCP) - FDVACAC + .Item("DIASO").Total
                            If mTotal <= 0 Then
                                mTotal = 0
                            End If
                            Dim FPercent As Double = 0.13
                            ' This reduces to 1.3 times the minimum salary per day, so the cap
                            ' only bites when SueldoDiario is above ten times SalMinDF. For
                            ' example, with 15 days, SueldoDiario 1500 and SalMinDF 100: the
                            ' amount is 2925 and the cap is 1950, so 1950 is paid.
                            Dim MaxPrestacion As Double = ((SalMinDF * 10 * 30 * (0.13)) / 30) * mTotal

                            lMonto = lTRABAJADOR.SueldoDiario * 0.13 * mTotal
                            If lMonto > MaxPrestacion Then
                                lMonto = MaxPrestacion
                            End If
                            ' Cap2 keeps the computed amount alongside Total.
                            .Item("13").Cap2 = lMonto
                            .Item("13").Total = lMonto
                        End If
                    End If
                    .Item("13").Exento = 0
                    ' Gravado takes lMonto. That is the captured amount, the computed amount, or
                    ' zero when the capture asked for no payment.
                    .Item("13").Gravado = lMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function


    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' The same capture-or-keep pattern as 12: Cap1 replaces Total only when captured, and
            ' the whole amount goes to PGR1 as taxable.
            If lCONCEPTOS("13A").Capturado = True Then lCONCEPTOS("13A").Total = lCONCEPTOS("13A").Cap1
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("13A").Total

            lCONCEPTOS("13A").Exento = 0
            lCONCEPTOS("13A").Gravado = lCONCEPTOS("13A").Total - lCONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            ' A nonzero Cap1 overrides Total whether or not the concept is marked captured. A zero
            ' Cap1 leaves the earlier Total in place.
            If lCONCEPTOS("14").Cap1 <> 0 Then
                lCONCEPTOS("14").Total = lCONCEPTOS("14").Cap1
            End If


            lCONCEPTOS("PGR1").Total += lCONCEPTOS("14").Total

            lCONCEPTOS("14").Exento = 0
            lCONCEPTOS("14").Gravado = lCONCEPTOS("14").Total - lCONCEPTOS("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function


    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured concept with zero Cap1 pays nothing from days. Otherwise each Cap1 unit
            ' pays two daily salaries. Cap2 is then added as an extra amount: Cap1 = 1.5, salary
            ' 400 and Cap2 = 100 give 1200 + 100 = 1300.
            If lCONCEPTOS("15").Capturado Then
                If lCONCEPTOS("15").Cap1 <> 0 Then
                    lCONCEPTOS("15").Total = lCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    lCONCEPTOS("15").Total = 0
                End If
            Else
                lCONCEPTOS("15").Total = lCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            lCONCEPTOS("15").Total += lCONCEPTOS("15").Cap2
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("15").Total

            lCONCEPTOS("15").Exento = 0
            lCONCEPTOS("15").Gravado = lCONCEPTOS("15").Total - lCONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function


    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("16").Capturado Then
                ' When captured, Cap1 is a number of days at the daily salary, and if Cap1 is zero
                ' then Cap2 is taken as a direct amount. When not captured, the earlier Total
                ' stays.
                If lCONCEPTOS("16").Cap1 <> 0 Then
                    lCONCEPTOS("16").Total = lCONCEPTOS("16").Cap1 * lTRABAJADOR.SueldoDiario
                Else
                    lCONCEPTOS("16").Total = lCONCEPTOS("16").Cap2
                End If
            End If

            ' The whole amount is exempt. Unlike the other concepts here, it is added to neither
            ' PGR1 nor EXEN.
            lCONCEPTOS("16").Exento = lCONCEPTOS("16").Total
            lCONCEPTOS("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lCONCEPTOS("16A").Capturado = True Then lCONCEPTOS("16A").Total = lCONCEPTOS("16A").Cap1
            ' Cap2 is added on every call. When the concept is not captured, it is added on top of
            ' the Total already held.
            lCONCEPTOS("16A").Total += lCONCEPTOS("16A").Cap2
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("16A").Total

            lCONCEPTOS("16A").Exento = 0
            lCONCEPTOS("16A").Gravado = lCONCEPTOS("16A").Total - lCONCEPTOS("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lCONCEPTOS("16B").Capturado = True Then lCONCEPTOS("16B").Total = lCONCEPTOS("16B").Cap1
            ' The same as 16A: a captured Cap1 replaces Total, Cap2 is always added, and
            ' everything goes to PGR1 as taxable.
            lCONCEPTOS("16B").Total += lCONCEPTOS("16B").Cap2
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("16B").Total

            lCONCEPTOS("16B").Exento = 0
            lCONCEPTOS("16B").Gravado = lCONCEPTOS("16B").Total - lCONCEPTOS("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lCONCEPTOS("17B").Capturado = True Then lCONCEPTOS("17B").Total = lCONCEPTOS("17B").Cap1
            ' This adds to neither PGR1 nor EXEN, so only the concept's own Exento/Gravado reflect
            ' it.
            lCONCEPTOS("17B").Total += lCONCEPTOS("17B").Cap2

            lCONCEPTOS("17B").Exento = 0
            lCONCEPTOS("17B").Gravado = lCONCEPTOS("17B").Total - lCONCEPTOS("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim mSalarioMinimo As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
            ' Total is always recomputed: each Cap1 day pays two daily salaries, plus the amount
            ' in Cap2. Nothing here reads Capturado.
            lCONCEPTOS("17").Total = lCONCEPTOS("17").Cap1 * lTRABAJADOR.SueldoDiario * 2 + lCONCEPTOS("17").Cap2
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("17").Total

            lCONCEPTOS("17").Exento = 0

            ' Half of the Total is exempt, up to five minimum salaries when Cap1 is under 2 and
            ' ten otherwise. With a minimum of 200: Cap1 = 1 and salary 600 give Total 1200, half
            ' 600, under the cap of 1000, so 600 is exempt. Cap1 = 3 gives 3600, half 1800, under
            ' the cap of 2000.
            If lCONCEPTOS("17").Cap1 < 2 Then
                If (lCONCEPTOS("17").Total / 2) > mSalarioMinimo * 5 Then
                    lCONCEPTOS("17").Exento = mSalarioMinimo * 5
                Else
                    lCONCEPTOS("17").Exento = lCONCEPTOS("17").Total / 2
                End If
            Else
                If (lCONCEPTOS("17").Total / 2) > mSalarioMinimo * 10 Then
                    lCONCEPTOS("17").Exento = mSalarioMinimo * 10
                Else
                    lCONCEPTOS("17").Exento = lCONCEPTOS("17").Total / 2
                End If
            End If
            ' EX17 is assigned, not accumulated, so it always holds this call's exempt part. 10C
            ' later reads 17's Exento.
            lCONCEPTOS("EX17").Total = lCONCEPTOS("17").Exento
            lCONCEPTOS("17").Gravado = lCONCEPTOS("17").Total - lCONCEPTOS("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim mSalarioMinimo As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
            ' The same formula and exempt split as concept 17: two daily salaries per Cap1 day
            ' plus Cap2, half exempt up to five or ten minimum salaries.
            lCONCEPTOS("18").Total = lCONCEPTOS("18").Cap1 * lTRABAJADOR.SueldoDiario * 2 + lCONCEPTOS("18").Cap2
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("18").Total

            lCONCEPTOS("18").Exento = 0

            If lCONCEPTOS("18").Cap1 < 2 Then
                If (lCONCEPTOS("18").Total / 2) > mSalarioMinimo * 5 Then
                    lCONCEPTOS("18").Exento = mSalarioMinimo * 5
                Else
                    lCONCEPTOS("18").Exento = lCONCEPTOS("18").Total / 2
                End If
            Else
                If (lCONCEPTOS("18").Total / 2) > mSalarioMinimo * 10 Then
                    lCONCEPTOS("18").Exento = mSalarioMinimo * 10
                Else
                    lCONCEPTOS("18").Exento = lCONCEPTOS("18").Total / 2
                End If
            End If
            ' EX18 is overwritten with this call's exempt part, and 10C later reads 18's Exento.
            lCONCEPTOS("EX18").Total = lCONCEPTOS("18").Exento
            lCONCEPTOS("18").Gravado = lCONCEPTOS("18").Total - lCONCEPTOS("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            '-----------------------------VERIFICA SI APLICA PRIMA DOMINICAL

            Dim FDOMINGOS As Double = lCONCEPTOS("DVIG").Total - lCONCEPTOS("DAUS").Total
            ' Sundays in the period are DVIG minus DAUS. When that is zero no premium is computed,
            ' and only the captured or existing EX19 is added to EXEN at the end.
            If FDOMINGOS <> 0 Then
                If lCONCEPTOS("19").Cap1 <> 0 Or lCONCEPTOS("19").Cap2 <> 0 Or lCONCEPTOS("19").Cap3 <> 0 Or lCONCEPTOS("19").Capturado Then
                    ' Only one capture field is used, checked in order Cap3, then Cap2, then Cap1.
                    ' If the concept is captured but all three are zero, no branch runs and EX19
                    ' keeps its earlier value.
                    If lCONCEPTOS("19").Cap3 <> 0 Then
                        ' Cap2 is the number of Sundays and Cap3 the premium rate. Two Sundays at
                        ' salary 500 with Cap3 = 0.25 give 250. With a minimum of 200 the exempt
                        ' cap is 400, so all 250 is exempt.
                        lCONCEPTOS("19").Total = lCONCEPTOS("19").Cap2 * lTRABAJADOR.SueldoDiario * lCONCEPTOS("19").Cap3
                        Dim mTopeC As Double = GetSalarioMinimo_(lTRABAJADOR, mPERIODO)

                        If lCONCEPTOS("19").Total > mTopeC * lCONCEPTOS("19").Cap2 Then
                            lCONCEPTOS("EX19").Total = mTopeC * lCONCEPTOS("19").Cap2
                            ' Only the part above the cap, which is the taxable part, is added to
                            ' PGR1. A fully exempt premium adds nothing to PGR1.
                            lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("19").Total - (mTopeC * lCONCEPTOS("19").Cap2))

                            lCONCEPTOS("19").Exento = mTopeC * lCONCEPTOS("19").Cap2
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        Else
                            lCONCEPTOS("EX19").Total = lCONCEPTOS("19").Total

                            lCONCEPTOS("19").Exento = lCONCEPTOS("19").Total
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        End If


                    ElseIf lCONCEPTOS("19").Cap2 <> 0 Then
                        ' Same as the Cap3 branch, but the rate comes from the global
                        ' PrimaDominical parameter instead of Cap3.
                        lCONCEPTOS("19").Total = lCONCEPTOS("19").Cap2 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mTopeC As Double = GetSalarioMinimo_(lTRABAJADOR, mPERIODO)

                        If lCONCEPTOS("19").Total > mTopeC * lCONCEPTOS("19").Cap2 Then
                            lCONCEPTOS("EX19").Total = mTopeC * lCONCEPTOS("19").Cap2
                            lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("19").Total - (mTopeC * lCONCEPTOS("19").Cap2))

                            lCONCEPTOS("19").Exento = mTopeC * lCONCEPTOS("19").Cap2
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        Else
                            lCONCEPTOS("EX19").Total = lCONCEPTOS("19").Total

                            lCONCEPTOS("19").Exento = lCONCEPTOS("19").Total
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        End If


                    ElseIf lCONCEPTOS("19").Cap1 <> 0 Then
                        ' These exclusion lists are searched as stored, without stripping spaces
                        ' or adding outer commas. An entry only matches when the list has commas
                        ' on both sides of it. Any match exits before EX19 and EXEN are touched.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & lTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Exit Function
                        End If
                        ' A worker whose rest day is Sunday gets no premium on this path, and the
                        ' method exits without updating EXEN.
                        Dim mDomingo As Boolean = (lTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lTRABAJADOR.Descanso2.Trim = "DOMINGO")
                        If mDomingo Then Exit Function

                        ' Cap1 is the number of Sundays here, and the exempt cap is one minimum
                        ' salary per Sunday.
                        lCONCEPTOS("19").Total = lCONCEPTOS("19").Cap1 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mTopeC As Double = GetSalarioMinimo_(lTRABAJADOR, mPERIODO)

                        If lCONCEPTOS("19").Total > mTopeC * lCONCEPTOS("19").Cap1 Then
                            lCONCEPTOS("EX19").Total = mTopeC * lCONCEPTOS("19").Cap1
                            lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Total + (lCONCEPTOS("19").Total - (mTopeC * lCONCEPTOS("19").Cap1))

                            lCONCEPTOS("19").Exento = mTopeC * lCONCEPTOS("19").Cap1
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        Else
                            lCONCEPTOS("EX19").Total = lCONCEPTOS("19").Total

                            lCONCEPTOS("19").Exento = lCONCEPTOS("19").Total
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento

                        End If
                    End If
                    ' A captured EX19 overrides the computed exempt amount with its Cap1 before it
                    ' is added to EXEN.
                    If lCONCEPTOS("EX19").Capturado Then lCONCEPTOS("EX19").Total = lCONCEPTOS("EX19").Cap1
                    lCONCEPTOS("EXEN").Total = lCONCEPTOS("EXEN").Total + lCONCEPTOS("EX19").Total
                    ' Leaving here stops the statements below from adding EX19 to EXEN a second
                    ' time.
                    Exit Function
                End If
            End If

            ' This path is reached when there are no Sundays to pay, or when 19 has no capture at
            ' all. EXEN still gets EX19, which may be a captured override.
            If lCONCEPTOS("EX19").Capturado Then lCONCEPTOS("EX19").Total = lCONCEPTOS("EX19").Cap1
            lCONCEPTOS("EXEN").Total = lCONCEPTOS("EXEN").Total + lCONCEPTOS("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lCONCEPTOS("20").Capturado Then
                ' Captured days in Cap1 are paid at the daily salary and copied into DVAC's Cap1.
                ' A captured zero Cap1 instead takes Cap2 as the amount.
                If lCONCEPTOS("20").Cap1 <> 0 Then
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap1 * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS("DVAC").Cap1 = lCONCEPTOS("20").Cap1
                Else
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap2
                End If
            Else
                ' Without capture, DVAC's Total gives the days, and they are recorded in 20's
                ' Cap1. When DVAC is zero, Total keeps its earlier value.
                If lCONCEPTOS("DVAC").Total > 0 Then
                    lCONCEPTOS("20").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS("DVAC").Total
                    lCONCEPTOS("20").Cap1 = lCONCEPTOS("DVAC").Total
                End If
            End If

            ' The whole vacation pay is added to PGR1 and is taxable.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("20").Total

            lCONCEPTOS("20").Exento = 0
            lCONCEPTOS("20").Gravado = lCONCEPTOS("20").Total - lCONCEPTOS("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            ' This is the number of days in the month of the period's start date.
            Dim lDiasFebrero As Integer = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            Dim lDiasVac As Integer = 0
            ' One extra day is added only when that month has 31 days, the period category starts
            ' with Q, the period ends a month, the worker type starts with C, and PagoConfianza is
            ' on.
            If lDiasFebrero = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                lDiasVac = 1
            End If
            ' Completed years plus one. A December start and a January period end give 0, plus
            ' 1, so seniority 1. A first-year worker gets seniority 1.
            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is found by worker type and by seniority, compared as text. Single quotes in
            ' the type are doubled so they cannot break the filter.
            Dim Drw() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")
            Dim lDiasAnuales As Integer = 0
            Dim lPrima As Double = 0
            Dim lFactor As Double = 0
            ' With no matching row, the factor stays zero, so both 20A and 21's Cap1 become zero.
            If Drw.Length > 0 Then
                lDiasAnuales = Drw(0).Item("dias_vacaciones")
                lPrima = Drw(0).Item("porcentaje_prima")
                ' Annual vacation days spread over the year: 12 days gives 12 / 365 ≈ 0.032877 per
                ' day.
                lFactor = (lDiasAnuales / 365)
            End If

            lCONCEPTOS("21").Cap1 = lFactor
            ' Concept 21 is marked captured with the same factor, so any later step reading 21
            ' sees it as a captured value.
            lCONCEPTOS("21").Capturado = True

            lCONCEPTOS("20A").Cap1 = lFactor
            ' The factor is applied to payroll days plus pending days plus the possible extra day.
            ' With 15 DNOM days, 0 DPEND, 1 extra day, a factor of 0.032877 and a salary of 500,
            ' the result is 16 * 0.032877 * 500 ≈ 263.01. All of it is taxable, and it is not
            ' added to PGR1 here.
            lCONCEPTOS("20A").Total = lFactor * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lDiasVac) * lTRABAJADOR.SueldoDiario
            lCONCEPTOS("20A").Exento = 0
            lCONCEPTOS("20A").Gravado = lCONCEPTOS("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

End Class
