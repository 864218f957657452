' Computes individual payroll concepts for one worker and period by reading and writing entries of
' a shared concept collection keyed by code strings such as "10C", "17" or "PGR1". Each method
' works out a concept's Total and splits it into Exento and Gravado, and many also add into
' accumulator concepts (PGR1, EXEN, EX10, EX17, EX18, EX19), so results pass between methods
' through the collection; the function values are never set. Several methods read values other
' concepts already hold (DVIG, DAUS, DVAC, DNOM, DPEND and the Exento of 10, 17 and 18), so those
' must be filled before they run. Every method traps any exception, shows its message in a dialog
' and returns, keeping whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO


    '----------------------------------------------------------------------------------------------
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Prices fixed overtime as Cap1 units at twice one seventh of the daily wage, then splits
        ' the amount into exempt and taxable parts. Example: Cap1 3 and SueldoDiario 350 give 3 ×
        ' 50 × 2 = 300.
        Try

            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            lTRABAJADOR = mTRABAJADOR

            Dim TOTAL_EXENTO As Double
            Dim SALARIO_MINIMO As Double
            Dim FRACCION2 As Double

            With lCONCEPTOS

                ' Nothing is computed unless the concept was captured; otherwise Total, Exento and
                ' Gravado keep their values and nothing is added to EX10 or EXEN.
                If .Item("10C").Capturado Then

                    .Item("10C").Total = (.Item("10C").Cap1 * (lTRABAJADOR.SueldoDiario / 7) * 2)
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ' FRACCION2 is five times the minimum wage returned for this worker and
                    ' period. It caps the exempt half and is also the threshold for the combined
                    ' exemption check below.
                    SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    FRACCION2 = SALARIO_MINIMO * 5

                    If .Item("10C").Total <> 0 Then

                        ' At or below the minimum wage the whole amount is exempt, and the
                        ' combined exemption check is skipped.
                        If lTRABAJADOR.SueldoDiario <= SALARIO_MINIMO Then

                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0

                        Else

                            ' Half is exempt up to FRACCION2. Example: minimum 200 gives FRACCION2
                            ' 1000; a Total of 300 has half 150, so 150 is exempt and 150 taxable;
                            ' a Total of 2400 has half 1200, so 1000 is exempt and 1400 taxable.
                            If .Item("10C").Total / 2 <= FRACCION2 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = FRACCION2 'SALARIO_MINIMO * 5
                                .Item("10C").Gravado = .Item("10C").Total - FRACCION2 'SALARIO_MINIMO * 5
                            End If

                            ' Reads the exempt parts already stored for concepts 10, 17 and 18, so
                            ' the methods that fill them must run first for their amounts to
                            ' count. When their sum exceeds FRACCION2, concept 10C loses its
                            ' exemption entirely.
                            TOTAL_EXENTO = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            If TOTAL_EXENTO > FRACCION2 Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If

                        End If

                        ' These add rather than assign, so running this method twice for the same
                        ' worker counts the exempt part twice.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If

                End If


            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured Cap1 replaces the Total; otherwise the existing Total is kept. Either way the
        ' Total is added to PGR1 and is fully taxable.
        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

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

    '----------------------------------------------------------------------------------------------
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRAER_CONCEPTO As Boolean = False
        Dim TOT_E1_E5 As Double = 0
        Dim TOT_E3_E4 As Double = 0
        Dim TOT_P1 As Double = 0
        Dim COMPENSACION_EJECUTIVA As Double = 0
        Dim COMPENSACION_EJECUTIVA_TOPE As Double = 0
        Dim FACTOR_COMPENSACION_EJECUTIVA As Double = 0
        Try

            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SALARIO_MINIMO As Double
            Dim DIASCOMPFIJOS As Integer
            Dim FACTOR_VIGENTES As Double

            ' Takes the minimum wage straight from the SalarioMinimoDf parameter rather than from
            ' GetSalarioMinimo_, which the other methods here call.
            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf


            DIASCOMPFIJOS = lPERIODO.Dias
            COMPENSACION_EJECUTIVA = 0
            ' Total is zeroed first, so a worker whose company key is not one of the five listed
            ' ends with Total 0, while Exento and Gravado keep their values.
            lCONCEPTOS.Item("13").Total = COMPENSACION_EJECUTIVA
            If lTRABAJADOR.ClaveCompania.Trim = "001" Or lTRABAJADOR.ClaveCompania.Trim = "002" Or _
               lTRABAJADOR.ClaveCompania.Trim = "003" Or lTRABAJADOR.ClaveCompania.Trim = "004" Or _
               lTRABAJADOR.ClaveCompania.Trim = "005" Then
                ' Captured with a nonzero Cap1 uses Cap1 as the amount. Captured with Cap1 0
                ' computes it only when Cap3 is 1 and otherwise forces 0. An uncaptured concept is
                ' always computed.
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then

                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        COMPENSACION_EJECUTIVA = mCONCEPTOS.Item("13").Total

                    Else

                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            TRAER_CONCEPTO = True
                        Else
                            COMPENSACION_EJECUTIVA = 0
                            mCONCEPTOS.Item("13").Total = COMPENSACION_EJECUTIVA
                        End If

                    End If

                Else

                    TRAER_CONCEPTO = True

                End If

                If TRAER_CONCEPTO Then

                    Dim drTRABAJADOR() As DataRow

                    ' Finds the worker's row in the extra data table, doubling single quotes so a
                    ' quote in the key stays inside the filter literal. With no row, or a DBNull
                    ' COMP_EJECUTIVA, the worker is treated as not eligible.
                    drTRABAJADOR = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim bolCompEjec As Boolean = False
                    If drTRABAJADOR.Length > 0 Then
                        bolCompEjec = IIf(IsDBNull(drTRABAJADOR(0)("COMP_EJECUTIVA")) = False, drTRABAJADOR(0)("COMP_EJECUTIVA"), False)
                    End If

                    If bolCompEjec = True Then
                        ' Spaces are stripped from the configured list, and both the list and the
                        ' key are wrapped in commas, so only a whole key matches: "A1, B2" becomes
                        ' ",A1,B2,", where B2 matches and B does not. Returning here leaves Total
                        ' at 0 and Exento and Gravado unchanged.
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        TOT_E1_E5 = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total)
                        TOT_P1 = (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total)
                        TOT_E3_E4 = mCONCEPTOS.Item("DAUS").Total

                        ' Days counted are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at
                        ' 0.
                        FACTOR_VIGENTES = (mCONCEPTOS.Item("DVIG").Total + TOT_P1) - TOT_E3_E4
                        FACTOR_VIGENTES = FACTOR_VIGENTES + mCONCEPTOS.Item("DIASO").Total
                        If FACTOR_VIGENTES <= 0 Then FACTOR_VIGENTES = 0

                        FACTOR_COMPENSACION_EJECUTIVA = 0.13
                        ' The cap reduces to minimum wage × 1.3 × days, so payment is capped once
                        ' the daily wage exceeds ten minimum wages. Example: minimum 200 and 15
                        ' days give a cap of 3900; SueldoDiario 2500 gives 2500 × 0.13 × 15 =
                        ' 4875, which is cut to 3900.
                        COMPENSACION_EJECUTIVA_TOPE = ((SALARIO_MINIMO * 10 * 30) * 0.13) / 30 * FACTOR_VIGENTES
                        COMPENSACION_EJECUTIVA = (lTRABAJADOR.SueldoDiario * 0.13 * FACTOR_VIGENTES)

                        If COMPENSACION_EJECUTIVA > COMPENSACION_EJECUTIVA_TOPE Then
                            COMPENSACION_EJECUTIVA = COMPENSACION_EJECUTIVA_TOPE
                        End If

                        ' The computed amount is kept in Cap2 as well as in Total.
                        mCONCEPTOS.Item("13").Cap2 = COMPENSACION_EJECUTIVA
                        mCONCEPTOS.Item("13").Total = COMPENSACION_EJECUTIVA

                    End If
                End If

                ' Reached for every listed company, including the manual Cap1 path, where
                ' COMPENSACION_EJECUTIVA equals Cap1. The whole amount is taxable.
                mCONCEPTOS.Item("13").Exento = 0
                mCONCEPTOS.Item("13").Gravado = COMPENSACION_EJECUTIVA

            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

        Exit Function

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same pattern as concept 12: a captured Cap1 replaces the Total, and the Total is added
        ' to PGR1 and is fully taxable.
        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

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

    '----------------------------------------------------------------------------------------------
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With lCONCEPTOS

                ' The override depends on a nonzero Cap1 rather than on the Capturado flag. With
                ' Cap1 0 the existing Total is kept.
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

    '----------------------------------------------------------------------------------------------
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' Cap1 counts double shifts paid at twice the daily wage, and a captured concept
                ' with Cap1 0 gets 0. Cap2 is then added as a flat amount in every case. Example:
                ' Cap1 2, SueldoDiario 300 and Cap2 100 give 1200 + 100 = 1300.
                If .Item("15").Capturado Then

                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2

                ' The full Total goes into PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' A captured Cap1 counts days at the daily wage, a captured Cap1 of 0 takes Cap2
                ' as the amount, and an uncaptured concept keeps its Total.
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * lTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                ' The whole amount is exempt and is not added to PGR1.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' Cap2 is added whether or not the concept was captured, so for an uncaptured
                ' concept it lands on top of whatever Total already held.
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                .Item("16A").Total += .Item("16A").Cap2

                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' A captured Cap1 replaces the Total; Cap2 is then always added, so it accumulates
                ' on an uncaptured concept's existing Total.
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

    '----------------------------------------------------------------------------------------------
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' Same flow as 16A and 16B: a captured Cap1 sets the Total, Cap2 is always added,
                ' and the result goes to PGR1 as fully taxable.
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

    '----------------------------------------------------------------------------------------------
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SALARIO_MINIMO As Double

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lPERIODO As CLS_PERIODO = mPERIODO

            ' Total is Cap1 days at double the daily wage plus the flat Cap2. The whole Total goes
            ' into PGR1 before the exempt split.
            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

            With lCONCEPTOS

                .Item("17").Total = (.Item("17").Cap1 * lTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0


                ' Half the Total is exempt, capped at five minimum wages when Cap1 is below 2 and
                ' at ten otherwise. Example: minimum 200, Cap1 3 and SueldoDiario 1000 give a
                ' Total of 6000; half is 3000, which exceeds 2000, so 2000 is exempt and 4000
                ' taxable.
                If .Item("17").Cap1 < 2 Then


                    If (.Item("17").Total / 2) > SALARIO_MINIMO * 5 Then

                        .Item("17").Exento = SALARIO_MINIMO * 5

                    Else

                        .Item("17").Exento = .Item("17").Total / 2

                    End If

                Else

                    If (.Item("17").Total / 2) > SALARIO_MINIMO * 10 Then

                        .Item("17").Exento = SALARIO_MINIMO * 10

                    Else

                        .Item("17").Exento = .Item("17").Total / 2

                    End If

                End If

                ' EX17 is assigned rather than accumulated and holds only this concept's exempt
                ' part. Concept 17's Exento is also read by p_10C_HORAS_EXTRAS_FIJAS_.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SALARIO_MINIMO As Double

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim lPERIODO As CLS_PERIODO = mPERIODO

            ' Mirrors concept 17: Cap1 days at double the daily wage plus the flat Cap2, with the
            ' whole Total added to PGR1.
            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

            With lCONCEPTOS

                .Item("18").Total = (.Item("18").Cap1 * lTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total

                .Item("18").Exento = 0


                ' Below 2 days the exempt half is capped at five minimum wages, otherwise at ten.
                ' Example: minimum 200, Cap1 1 and SueldoDiario 400 give a Total of 800; half is
                ' 400, which is under 1000, so 400 is exempt and 400 taxable.
                If .Item("18").Cap1 < 2 Then

                    If (.Item("18").Total / 2) > SALARIO_MINIMO * 5 Then

                        .Item("18").Exento = SALARIO_MINIMO * 5

                    Else

                        .Item("18").Exento = .Item("18").Total / 2

                    End If

                Else

                    If (.Item("18").Total / 2) > SALARIO_MINIMO * 10 Then

                        .Item("18").Exento = SALARIO_MINIMO * 10

                    Else

                        .Item("18").Exento = .Item("18").Total / 2

                    End If

                End If

                ' EX18 is assigned, not added. Concept 18's Exento is read by
                ' p_10C_HORAS_EXTRAS_FIJAS_.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SALARIO_MINIMO As Double
        Dim TOTAL As Double

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            ' Active days are DVIG minus DAUS. With none, concept 19 is left untouched, but EX19
            ' is still added to EXEN at the end.
            TOTAL = (lCONCEPTOS.Item("DVIG").Total - lCONCEPTOS.Item("DAUS").Total)

            With lCONCEPTOS

                If TOTAL <> 0 Then

                    ' Three pricings are tried in order. A nonzero Cap3 means Cap2 Sundays × daily
                    ' wage × Cap3 as the rate. Otherwise a nonzero Cap2 means Cap2 Sundays at the
                    ' PrimaDominical parameter. Otherwise a nonzero Cap1 means Cap1 Sundays at
                    ' that parameter, after the exclusions below.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap3 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * lTRABAJADOR.SueldoDiario * .Item("19").Cap3

                            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                            ' One minimum wage per Sunday counted is exempt. Only the part above
                            ' that limit goes into PGR1; under the limit nothing is added.
                            ' Example: Cap2 2, SueldoDiario 500, Cap3 0.25 and minimum 200 give a
                            ' Total of 250, under 400, so all 250 is exempt.
                            If .Item("19").Total > (SALARIO_MINIMO * .Item("19").Cap2) Then
                                .Item("EX19").Total = SALARIO_MINIMO * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (SALARIO_MINIMO * .Item("19").Cap2)
                                .Item("19").Exento = SALARIO_MINIMO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        ElseIf .Item("19").Cap2 <> 0 Then

                            .Item("19").Total = .Item("19").Cap2 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                            If .Item("19").Total > (SALARIO_MINIMO * .Item("19").Cap2) Then
                                .Item("EX19").Total = SALARIO_MINIMO * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (SALARIO_MINIMO * .Item("19").Cap2)
                                .Item("19").Exento = SALARIO_MINIMO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' Each exclusion list is searched as it stands for the key wrapped in
                            ' commas, so an entry matches only when the configured text has a
                            ' comma on each side of it. A match, or a rest day of DOMINGO, returns
                            ' before EX19 is added to EXEN.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & lTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") Then
                                Exit Function
                            End If

                            If lTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                Exit Function
                            End If


                            .Item("19").Total = .Item("19").Cap1 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                            If .Item("19").Total > (SALARIO_MINIMO * .Item("19").Cap1) Then
                                .Item("EX19").Total = SALARIO_MINIMO * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (SALARIO_MINIMO * .Item("19").Cap1)
                                .Item("19").Exento = SALARIO_MINIMO * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        End If

                    End If

                End If

                ' EX19 keeps its previous value when no branch assigned it, and that value is
                ' added here on every path that reaches this line.
                .Item("EXEN").Total += .Item("EX19").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS

                ' A captured Cap1 counts vacation days at the daily wage and is copied into
                ' DVAC.Cap1; a captured Cap1 of 0 takes Cap2 as the amount. Uncaptured, the days
                ' come from DVAC's Total and are recorded in Cap1; with DVAC at 0 the existing
                ' Total is kept.
                If .Item("20").Capturado Then

                    If .Item("20").Cap1 <> 0 Then

                        .Item("20").Total = .Item("20").Cap1 * lTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = (.Item("20").Cap1)

                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If

                Else

                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = lTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total

                    End If


                End If

                ' Added to PGR1 and fully taxable.
                .Item("PGR1").Total += .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    '------------------
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim ldrFactorIntegracion() As DataRow
        Dim xDiasVac As Integer = 0, xPorcPago As Double, xFactorDias As Double
        Dim xAntiguedad As Integer
        Dim xDiasMes As Integer
        Dim xvacCompletoMensuales As Integer = 0

        Try
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            ' xDiasMes is the length of the month in which the period starts.
            xDiasMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' One extra day is paid when that month has 31 days, the period category starts with
            ' Q, the period is flagged as month end, the worker type starts with C and the
            ' PagoConfianza parameter is on.
            If xDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                xvacCompletoMensuales = 1
            End If


            ' Seniority counts completed anniversaries plus one. Joining in December with a
            ' period ending the next January gives 0 completed years, so seniority 1.
            xAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the integration row for the worker type and seniority. With no row, the
            ' days and the factor stay 0, so 20A's Total becomes 0.
            ldrFactorIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xAntiguedad & "'")
            xDiasVac = 0
            xPorcPago = 0 : xFactorDias = 0
            If ldrFactorIntegracion.Length > 0 Then
                xDiasVac = ldrFactorIntegracion(0)("dias_vacaciones")
                xPorcPago = ldrFactorIntegracion(0)("porcentaje_prima")
                xFactorDias = xDiasVac / 365
            End If

            ' Concept 21 gets the same daily factor and is flagged Capturado, even when the factor
            ' is 0.
            lCONCEPTOS.Item("21").Cap1 = xFactorDias
            lCONCEPTOS.Item("21").Capturado = True

            lCONCEPTOS.Item("20A").Cap1 = xFactorDias
            ' Total is vacation days ÷ 365 × (DNOM + DPEND + extra day) × daily wage. Example: 15
            ' days, DNOM 15, DPEND 0, extra day 1 and SueldoDiario 365 give 15/365 × 16 × 365 =
            ' 240. It is fully taxable and is not added to PGR1.
            lCONCEPTOS.Item("20A").Total = xFactorDias * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + xvacCompletoMensuales) * lTRABAJADOR.SueldoDiario
            lCONCEPTOS.Item("20A").Exento = 0
            lCONCEPTOS.Item("20A").Gravado = lCONCEPTOS.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


End Class
