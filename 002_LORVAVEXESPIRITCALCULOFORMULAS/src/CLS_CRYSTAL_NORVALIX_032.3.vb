' Works out one worker's payroll concepts for a period, writing Total, Exento and Gravado into
' entries of the concept collection, which are looked up by code. Each public p_ method reads the
' entry's captured values (Cap1, Cap2, Cap3, Capturado), the worker's SueldoDiario and the global
' gPARAMS02 values: the UMA or minimum daily wage, the dominical rate and the exclusion lists.
' Most methods also add their Total to the shared "PGR1" entry, and some add their Exento to
' "EX10", "EXEN", "EX17", "EX18" or "EX19", so each method should run once per calculation. p_10C
' reads the Exento of "10", "17" and "18", so it sees whatever those entries hold when it runs.
' The private helpers return a split of doubled pay into a current Exento part and a running total
' of Exento, measured against a cap.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONCEPTOS_FIJOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS.CATALOGO_CONCEPTO
Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

#Region "SUB_DESCANSO_"
    ''' <summary>
    ''' Splits doubled pay for Dias days into parts and returns them. Monto(0) is the total,
    ''' Monto(1) the Exento for this call, Monto(2) the Gravado part and Monto(3) the running Exento
    ''' total once AcumEx is added. The cap is five times the chosen daily wage for each day in
    ''' nExentos. When Dias is zero or negative, the array comes back all zeros. When an exception
    ''' occurs, only a message box is shown and the function returns Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                              ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim DiasTrabajador As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim AuxExentos As Double
        Dim salario_diario As Double = 0
        ' Dim Monto(4) gives five slots, 0 to 4. Slot 4 is never written, so it always stays 0.
        Dim Monto(4) As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then
                ' ExentoUMA picks the UMA daily value for the cap; otherwise the minimum wage is
                ' used.
                salario_diario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: a daily wage of 100 and nExentos of 1 give a cap of 500.
                AuxExentos = salario_diario * 5 * nExentos
                ' Example: a SueldoDiario of 300 and Dias of 1 give a doubled total of 600.
                Monto(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                ' This check always uses the minimum wage, even when ExentoUMA chose the UMA for
                ' the cap. At or below it, the whole doubled amount counts as Exento and Monto(2)
                ' stays 0.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Monto(1) = Monto(0) : Monto(3) = Monto(0)
                Else

                    ' Half the total is Exento up to the cap. Example: half of 600 is 300, which
                    ' is within 500, so each of the three parts is 300.
                    If Monto(0) / 2 <= AuxExentos Then
                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                        Monto(3) = Monto(0) / 2
                    Else
                        Monto(1) = AuxExentos
                        Monto(2) = Monto(0) - AuxExentos
                        Monto(3) = AuxExentos
                    End If

                End If

                ' The running total may not pass the cap. Example: an AcumEx of 400 plus 300 gives
                ' 700, which is over 500, so Monto(1) drops to 100 and Monto(3) becomes 500.
                ' Monto(2) keeps its earlier value. If AcumEx is already at or above the cap,
                ' Monto(1) becomes 0.
                If AcumEx + Monto(3) > AuxExentos Then
                    Monto(1) = AuxExentos - AcumEx
                    If Monto(1) < 0 Then Monto(1) = 0
                    Monto(3) = AuxExentos
                Else
                    Monto(3) = AcumEx + Monto(3)
                End If

            End If

            Return Monto

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SUB_FESTIVO_"
    ''' <summary>
    ''' Works the same split as SUB_DESCANSO_. The one difference is that the nExentos passed in is
    ''' ignored: it is replaced by the number of days rounded up to a whole number.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal Dias As Double, ByVal MontoAnterior As Double, _
                              ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim DiasTrabajador As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim AuxExentos As Double
        Dim salario_diario As Double = 0
        Dim Monto(4) As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If Dias > 0 Then
                salario_diario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This is a ceiling of Dias. Example: 2.5 days gives Truncate 2, and the fraction
                ' bumps it to 3. Exactly 3 days stays 3. With a daily wage of 100, 2.5 days
                ' therefore gives a cap of 1500.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                AuxExentos = salario_diario * 5 * nExentos
                Monto(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Monto(1) = Monto(0) : Monto(3) = Monto(0)
                Else
                    If Monto(0) / 2 <= AuxExentos Then
                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                        Monto(3) = Monto(0) / 2
                    Else
                        Monto(1) = AuxExentos
                        Monto(2) = Monto(0) - AuxExentos
                        Monto(3) = AuxExentos
                    End If
                End If
                If AcumEx + Monto(3) > AuxExentos Then
                    Monto(1) = AuxExentos - AcumEx
                    If Monto(1) < 0 Then Monto(1) = 0
                    Monto(3) = AuxExentos
                Else
                    Monto(3) = AcumEx + Monto(3)
                End If
            End If
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The whole amount is Gravado. The Total is added to PGR1 whether or not it was captured.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When the entry was not captured, the Total keeps whatever value it already held.
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The doubled pay for fixed extra hours. Its Exento is capped at five daily wages and is
    ''' cancelled when other Exento amounts already pass that cap. The Exento is added to EX10 and
    ''' EXEN, and nothing is added to PGR1. An entry that was not captured is left untouched.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim SALARIO_DIARIO As Double
        Dim Primer5Horas As Double
        Try
            PERIODO = mPERIODO
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' Cap1 times one seventh of SueldoDiario, doubled. Example: a SueldoDiario of
                    ' 350 gives 50; doubled that is 100, and Cap1 of 4 gives 400.
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' Unlike the private helpers, both the low-wage check and the cap here use the
                    ' same wage, picked by the entry's AplicaUma flag.
                    SALARIO_DIARIO = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Primer5Horas = SALARIO_DIARIO * 5

                    If .Item("10C").Total <> 0 Then
                        Dim ExentoOtras As Double
                        ' A worker at or below that daily wage gets the whole Total as Exento.
                        If TRABAJADOR.SueldoDiario <= SALARIO_DIARIO Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half is Exento up to Primer5Horas. Example: a wage of 100 gives a
                            ' cap of 500. A Total of 1400 has a half of 700, which is over 500, so
                            ' Exento is 500 and Gravado is 900.
                            If .Item("10C").Total / 2 <= Primer5Horas Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Primer5Horas
                                .Item("10C").Gravado = .Item("10C").Total - Primer5Horas
                            End If
                            ' Reads the current Exento of concepts 10, 17 and 18. If their sum is
                            ' above the five-day cap, all of 10C becomes Gravado.
                            ExentoOtras = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If ExentoOtras > Primer5Horas Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Reached only when the Total is not zero. In that case the final Exento,
                        ' possibly 0, is added to both accumulators.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured Cap1 as the Total, adds it to PGR1 and marks it all Gravado.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to company keys 001 to 005. It uses either a captured amount, or a computed
    ''' 0.13-per-day share of SueldoDiario over the counted days, capped by the UMA or minimum wage.
    ''' The whole result is Gravado and is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ACUM_AUS As Double = 0
        Dim ACUM_VAC As Double = 0
        Dim TOTAL_DIAS As Double = 0.0
        Dim COMPENSO As Boolean = False
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' Picks the UMA daily value or the minimum wage from the entry's AplicaUma flag.
                ' This wage feeds the cap on the computed amount.
                Dim SalarioDiario As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasTrab As Integer = PERIODO.Dias
                Dim nDias As Double = 0.0
                Dim Proporcional As Double
                Dim ACUM_DIASP As Double = 0
                Dim ACUM_AUS_NP As Double = 0
                Dim TOTAL_CALCULO As Double = 0
                Dim TOTAL_DIAS_AFECTADOS As Double = 0
                Dim INCAPACIDAD As Double = 0
                Dim MANIOBRAS_NM As Double = 0

                TOTAL_CALCULO = 0
                ' Reset before the company check. For any other company the Total ends at 0, while
                ' Exento and Gravado are left as they were.
                .Item("13").Total = 0
                ' Trim makes the comparison ignore spaces around the company key.
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then
                    ' A captured nonzero Cap1 wins. A captured zero with Cap3 equal to 1 asks for
                    ' the computed amount, and a captured zero with any other Cap3 gives 0. An
                    ' entry that was not captured is always computed.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            TOTAL_CALCULO = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                COMPENSO = True
                            Else
                                TOTAL_CALCULO = 0
                                mCONCEPTOS.Item("13").Total = TOTAL_CALCULO
                            End If
                        End If
                    Else
                        COMPENSO = True
                    End If

                    If COMPENSO = True Then
                        nDias = 0
                        ' Doubling any single quote keeps a quote in the worker key from breaking
                        ' the Select filter expression.
                        Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(TRABAJADOR.Clave.Trim, "'", "''") & "'")
                        Dim bComp As Boolean = False
                        If dr.Length > 0 Then
                            ' A DBNull flag, or no matching row, means the amount is not computed,
                            ' so TOTAL_CALCULO stays 0.
                            bComp = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                        End If
                        If bComp = True Then
                            ' These are substring tests with no delimiters, so a key found
                            ' anywhere in the list string exits. On that path the Total has
                            ' already been reset to 0, and Exento and Gravado are not written.
                            If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function
                            nDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            ACUM_VAC = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                            ACUM_AUS = mCONCEPTOS.Item("DAUS").Total
                            ' This overwrites the sum from two lines up. The days come to DVIG +
                            ' DVAC + DIASC + DPEND - DAUS + DIASO.
                            nDias = mCONCEPTOS.Item("DVIG").Total + ACUM_VAC - ACUM_AUS
                            nDias += mCONCEPTOS.Item("DIASO").Total
                            ' Absences larger than the counted days clamp to 0 rather than giving
                            ' a negative amount.
                            If nDias <= 0 Then nDias = 0
                            Dim _factorFijoDias As Double = 0.13
                            ' This simplifies to SalarioDiario times 1.3 times nDias. Example: a
                            ' wage of 100 over 15 days gives 1950.
                            Proporcional = SalarioDiario * 10 * 30 * _factorFijoDias / 30 * nDias
                            TOTAL_CALCULO = TRABAJADOR.SueldoDiario * _factorFijoDias * nDias
                            ' Example: a SueldoDiario of 500 over 15 days gives 975, which stays
                            ' under the cap. A SueldoDiario of 1200 gives 2340, which is cut to
                            ' 1950. The cap only acts when SueldoDiario is above ten times
                            ' SalarioDiario.
                            If TOTAL_CALCULO > Proporcional Then TOTAL_CALCULO = Proporcional
                            .Item("13").Cap2 = TOTAL_CALCULO
                            .Item("13").Total = TOTAL_CALCULO
                        End If
                    End If
                    ' The whole amount is Gravado. Cap2 keeps a copy of the computed figure.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = TOTAL_CALCULO

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 12. The captured Cap1 becomes the Total, the Total is added to PGR1,
    ''' and it is all Gravado.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' Keyed on a nonzero Cap1 rather than Capturado. A zero Cap1 keeps the earlier
                ' Total, and that value is still added to PGR1.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 doubled daily wages plus the extra amount in Cap2. The sum goes to PGR1 and is all
    ''' Gravado.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        ' A captured zero Cap1 forces the base to 0. Otherwise both branches use
                        ' the same doubled-wage formula.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Example: a Cap1 of 1.5 and a SueldoDiario of 400 give 1200. Adding a Cap2 of 100
                ' gives 1300.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The whole Total is Exento and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        ' A nonzero Cap1 is taken as days of SueldoDiario. Otherwise Cap2 is taken
                        ' as a direct amount. An entry that was not captured keeps its earlier
                        ' Total.
                        .Item("16").Total = .Item("16").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function


    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                ' Cap2 is always added. For an entry that was not captured, it adds onto whatever
                ' Total was already there.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 16A. A captured Cap1 sets the Total, Cap2 is added on, the sum goes to PGR1, and it
    ''' is all Gravado.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 16A. A captured Cap1 sets the Total, Cap2 is added on, the sum goes to PGR1, and it
    ''' is all Gravado.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs whether or not the entry was captured. It pays Cap1 doubled daily wages plus Cap2, with
    ''' half as Exento up to five or ten daily wages depending on Cap1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SALARIO_DIARIO As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                PERIODO = mPERIODO
                SALARIO_DIARIO = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'Se multiplica por 2 del trabajo de los domingos
                .Item("17").Total = (.Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Below 2 in Cap1 the cap is five daily wages; otherwise it is ten. Example: a
                ' wage of 100 and a SueldoDiario of 400 with Cap1 of 1 give 800. Half is 400,
                ' under the cap of 500, so Exento is 400. With Cap1 of 3 the Total is 2400, and
                ' half of it, 1200, is cut to 1000.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > SALARIO_DIARIO * 5 Then
                        .Item("17").Exento = SALARIO_DIARIO * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > SALARIO_DIARIO * 10 Then
                        .Item("17").Exento = SALARIO_DIARIO * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is assigned rather than added to, so a second call replaces the earlier
                ' value.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as concept 17, applied to entry 18. The Exento is half, capped at five or ten
    ''' daily wages depending on Cap1, and it is written into EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SALARIO_DIARIO As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                PERIODO = mPERIODO
                SALARIO_DIARIO = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'Se multiplica por 2 del trabajo de los domingos
                .Item("18").Total = (.Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total

                .Item("18").Exento = 0
                ' Example: a Cap1 of 2 or more switches the cap to ten daily wages.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > SALARIO_DIARIO * 5 Then
                        .Item("18").Exento = SALARIO_DIARIO * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > SALARIO_DIARIO * 10 Then
                        .Item("18").Exento = SALARIO_DIARIO * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Sundays as days times SueldoDiario times the PrimaDominical rate. Exento is capped at
    ''' one daily wage per day, and the result is written to EX19. This Total is not added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasTrabajador As Double, SALARIO_DIARIO As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim AuxExentos As Double
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            With mCONCEPTOS
                ' An entry that was captured with both Cap1 and Cap2 at zero passes this check,
                ' but nothing is changed.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    ' A nonzero Cap2 takes priority and skips every exclusion check below.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        AuxExentos = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Example: with a rate of 0.25, a SueldoDiario of 600 and 2 days, the
                        ' Total is 300. A daily wage of 100 caps Exento at 200, so Gravado is 100.
                        ' With a SueldoDiario of 400 the Total is 200, which is not above 200, so
                        ' all of it is Exento.
                        If .Item("19").Total > AuxExentos * .Item("19").Cap2 Then
                            .Item("EX19").Total = AuxExentos * .Item("19").Cap2
                            .Item("19").Exento = AuxExentos * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else

                        If .Item("19").Cap1 <> 0 Then
                            ' The commas around the key limit the match to a whole entry, as long
                            ' as the list string puts commas around each key. An excluded worker
                            ' is marked not captured, and the Total is left as it was.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose first or second rest day is DOMINGO is excluded in
                            ' the same way as the listed types, departments and positions.
                            If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same formula as the Cap2 branch, with Cap1 as the number of days.
                            .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            AuxExentos = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' The cap grows with Cap1, at one daily wage for each day.
                            If .Item("19").Total > AuxExentos * .Item("19").Cap1 Then
                                .Item("EX19").Total = AuxExentos * .Item("19").Cap1
                                .Item("19").Exento = AuxExentos * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
End Class
