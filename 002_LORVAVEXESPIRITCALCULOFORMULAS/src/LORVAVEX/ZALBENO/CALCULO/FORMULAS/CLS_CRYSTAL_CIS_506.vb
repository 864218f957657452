' Calculates payroll perception concepts for one worker and period. Each p_ method reads the
' inputs of one concept in the shared concepts collection (the Capturado flag and Cap1, Cap2,
' Cap3), sets its Total, and splits it into Exento and Gravado. Many of them also add to
' accumulator concepts such as PGR1, EX10 and EXEN, or overwrite EX17, EX18 and EX19. Exempt
' limits are multiples of a daily reference: gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf,
' picked per concept by a flag. Calls must follow a fixed order, because p_10C reads the exempt
' amounts that p_17 and p_18 write. The two private helpers return five-element arrays and write
' nothing to the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.MODULOS

Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL_CIS_506
        Implements I_FORMULARIO

#Region "------------------------------------------------------------------------------------ FUNCIONES INTERNAS  --------------- "
        ''' <summary>
        ''' Returns an array whose index 0 is the total (twice the daily wage per day), 1 the exempt
        ''' part, 2 the taxed part and 3 the running exempt sum (AcumEx plus this exempt, saturating
        ''' at the cap). Index 4 is never written. The cap is five daily references times nExentos.
        ''' Example: wage 300, reference 100, Dias 2, nExentos 2 and AcumEx 0 give total 1200 and
        ''' cap 1000. Half is 600, so exempt 600, taxed 600 and index 3 is 600.
        ''' </summary>
        Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
            ' The bounds are 0 to 4, so there are five elements and all start at 0. With Dias at
            ' zero or below, the caller gets all zeros.
            Dim mRES(4) As Double
            Try
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    ' A true flag selects the UMA daily value. Otherwise the minimum-wage figure
                    ' is used.
                    Dim UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mExento As Double = UMA * 5 * nExentos
                    mRES(0) = (mTRAB.SueldoDiario * 2) * Dias 'TOTAL POR PAGAR

                    ' At or below the daily reference the whole amount is exempt, and index 2 is 0
                    ' unless the shared-cap check below makes part of it taxable.
                    If mTRAB.SueldoDiario <= UMA Then
                        mRES(1) = mRES(0) ' EXENTO
                        ' Index 3 holds this call's exempt amount until the shared-cap check below
                        ' turns it into a running sum.
                        mRES(3) = mRES(0)
                    Else
                        'En esta condicion se deja solo con las 5 umas
                        If mRES(0) / 2 <= mExento Then
                            ' Si la mitad del total es menor o igual al exento, se divide en 2 pagos
                            mRES(1) = mRES(0) / 2 ' EXENTO 
                            mRES(2) = mRES(0) / 2 ' GRABADO 
                            ' Index 3 mirrors the exempt half here.
                            mRES(3) = mRES(0) / 2
                        Else
                            ' Here half the total exceeds the cap, so the exempt part is exactly
                            ' the cap. Example: total 2400 with cap 1000 gives exempt 1000 and
                            ' taxed 1400.
                            mRES(1) = mExento
                            mRES(2) = mRES(0) - mExento
                            mRES(3) = mExento
                        End If
                    End If

                    ' AcumEx is the exempt amount already granted. Exempt is cut to the room left
                    ' under the cap, never below 0, e.g. AcumEx 700 plus 450 against 1000 leaves
                    ' 300 exempt. Index 2 takes the rest of the total.
                    If AcumEx + mRES(3) > mExento Then
                        mRES(1) = mExento - AcumEx
                        If mRES(1) < 0 Then mRES(1) = 0
                        mRES(2) = mRES(0) - mRES(1)
                        ' Once the cap is reached, the running exempt sum is reported as the cap
                        ' itself.
                        mRES(3) = mExento

                    Else
                        ' Below the cap, the running sum grows by this call's exempt amount.
                        mRES(3) = AcumEx + mRES(3)
                    End If

                End If
                Return mRES
            Catch ex As Exception
                MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works the same as SUB_DESCANSO_, except that the caller's nExentos is ignored. The
        ''' number of cap units is recomputed from Dias, rounded up.
        ''' </summary>
        Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
            Dim mRES(4) As Double
            Try
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim UMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A fractional day counts as a whole unit. Dias 2.5 truncates to 2 and has a
                    ' remainder, so it becomes 3, while Dias 3 stays 3.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' With 3 units and a reference of 100, the cap is 1500.
                    Dim mExento As Double = UMA * 5 * nExentos
                    mRES(0) = (mTRAB.SueldoDiario * 2) * Dias 'TOTAL POR PAGAR

                    If mTRAB.SueldoDiario <= UMA Then
                        mRES(1) = mRES(0) ' EXENTO
                        mRES(3) = mRES(0)
                    Else
                        'En esta condicion se deja solo con las 5 umas
                        If mRES(0) / 2 <= mExento Then
                            ' Si la mitad del total es menor o igual al exento, se divide en 2 pagos
                            mRES(1) = mRES(0) / 2 ' EXENTO 
                            mRES(2) = mRES(0) / 2 ' GRABADO 
                            mRES(3) = mRES(0) / 2
                        Else
                            mRES(1) = mExento
                            mRES(2) = mRES(0) - mExento
                            mRES(3) = mExento
                        End If
                    End If

                    ' Same shared-cap rule as in SUB_DESCANSO_. Index 2 takes the rest of the total.
                    If AcumEx + mRES(3) > mExento Then
                        mRES(1) = mExento - AcumEx
                        If mRES(1) < 0 Then mRES(1) = 0
                        mRES(2) = mRES(0) - mRES(1)
                        mRES(3) = mExento

                    Else
                        mRES(3) = AcumEx + mRES(3)
                    End If

                End If
                Return mRES
            Catch ex As Exception
                MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
            End Try
        End Function


#End Region

        ''' <summary>
        ''' Takes Cap1 as the amount only when the concept is captured. Otherwise Total keeps
        ''' whatever it already held. The whole amount is taxed.
        ''' </summary>
        Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


            Try
                With mCONCEPTOS

                    If .Item("10A").Capturado = True Then
                        .Item("10A").Total = .Item("10A").Cap1
                    End If

                    ' PGR1 is a running sum, and each call adds to it, so calling this twice
                    ' counts the concept twice.
                    .Item("PGR1").Total += .Item("10A").Total
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Pays Cap1 units at twice one seventh of the daily wage. Example: Cap1 3 with wage 700
        ''' gives 3 × 100 × 2 = 600. When the concept is not captured, nothing is recalculated and
        ''' nothing is added to EX10 or EXEN.
        ''' </summary>
        Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mPERIODO
                    With mCONCEPTOS


                        If .Item("10C").Capturado = True Then
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0

                            ' The reference is chosen by the concept's AplicaUma text. Only the
                            ' exact value "SI" selects the UMA.
                            Dim UMA As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' A single cap of five daily references is used, not scaled by units.
                            Dim mExento As Double = UMA * 5

                            ' A zero total leaves Exento and Gravado at 0 and adds nothing to the
                            ' accumulators.
                            If .Item("10C").Total <> 0 Then
                                Dim Acum As Double
                                ' In this branch the whole amount stays exempt, and the shared-cap
                                ' check against 10, 17 and 18 is not applied.
                                If mTRABAJADOR.SueldoDiario <= UMA Then 'Si es menor o igual al minimo valor de la UMA
                                    .Item("10C").Exento = .Item("10C").Total 'Exento el monto total
                                    .Item("10C").Gravado = 0
                                Else
                                    ' Example with reference 100 and cap 500: a total of 600 has
                                    ' half 300, which fits, so the split is 300 exempt and 300
                                    ' taxed.
                                    If .Item("10C").Total / 2 <= mExento Then 'Si la mitad del total es menor o igual al limite exento
                                        ' Calculo para dividir 2 pagos
                                        .Item("10C").Exento = .Item("10C").Total / 2 'exenta la mitad
                                        .Item("10C").Gravado = .Item("10C").Total / 2 'gravado la otra mitad
                                    Else ' si es mayor al limite exento
                                        ' Example: a total of 1400 has half 700, which exceeds the
                                        ' cap of 500, so exempt is 500 and taxed is 900.
                                        .Item("10C").Exento = mExento ' TOTAL EXENTO
                                        .Item("10C").Gravado = .Item("10C").Total - mExento 'TOTAL GRABADO EL EXCEDENTE
                                    End If
                                    ' Reads the exempt amounts of 10, 17 and 18 as they stand now,
                                    ' so those concepts must be calculated before this one. The
                                    ' adjustment applies when their sum plus this exempt exceeds
                                    ' the cap, and Gravado then takes the rest of the total.
                                    Acum = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                    If Acum + .Item("10C").Exento > mExento Then
                                        .Item("10C").Exento = mExento - Acum
                                        ' If the other concepts already use up the cap, exempt is
                                        ' floored at 0 and the whole total becomes taxed.
                                        If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    End If

                                End If

                                ' Both accumulators grow by this exempt amount. Total is not added
                                ' to PGR1 here, unlike 10A, 12 and 15.
                                .Item("EX10").Total += .Item("10C").Exento
                                .Item("EXEN").Total += .Item("10C").Exento


                            End If
                        End If

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured amount comes straight from Cap1 and is fully taxed. When not captured, the
        ''' prior Total is kept and still added to PGR1.
        ''' </summary>
        Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("12").Capturado = True Then
                            .Item("12").Total = .Item("12").Cap1
                        End If

                        .Item("PGR1").Total += .Item("12").Total
                        .Item("12").Exento = 0
                        .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes the concept from days and the daily wage, or takes a captured amount, for a
        ''' fixed set of company keys. The result is fully taxed and is not added to PGR1.
        ''' </summary>
        Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS

                            Dim UMA As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mDiasMes As Integer = mPERIODO.Dias
                            Dim mDiasGastosCiudad As Double
                            Dim mMonto As Double
                            Dim mExento As Double

                            Dim FechaBaja As String
                            Dim mUMA_Exento As Double

                            Dim vPercepciones As Double = 0
                            Dim vDeducciones As Double = 0


                            mMonto = 0
                            ' Total starts at 0, so every path that assigns nothing, including the
                            ' early exits, leaves it at 0.
                            .Item("13").Total = mMonto


                            Dim PagoComp As Boolean = False
                            ' Only these five company keys are handled. For any other key, Total
                            ' stays 0 and Exento and Gravado are left unchanged.
                            If (mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005") Then
                                ' Captured with a nonzero Cap1 uses Cap1 as the amount. Captured
                                ' with Cap1 0 and Cap3 = 1 computes the amount. Captured otherwise
                                ' gives 0. Not captured also computes the amount.
                                If mCONCEPTOS.Item("13").Capturado = True Then
                                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                        mMonto = mCONCEPTOS.Item("13").Total
                                    Else
                                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                            PagoComp = True
                                        Else
                                            mMonto = 0
                                            mCONCEPTOS.Item("13").Total = mMonto
                                        End If
                                    End If
                                Else
                                    PagoComp = True
                                End If

                                If PagoComp = True Then

                                    ' Single quotes in the key are doubled, so the DataTable
                                    ' filter literal stays well formed.
                                    Dim drDatosExtra As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                    Dim aCOMP_EJECUTIVA As Boolean = False
                                    ' Only the first matching row is read. No row, or a DBNull
                                    ' value, leaves the flag False, and Total then stays 0.
                                    If drDatosExtra.Length > 0 Then aCOMP_EJECUTIVA = IIf(IsDBNull(drDatosExtra(0).Item("COMP_EJECUTIVA")) = False, drDatosExtra(0).Item("COMP_EJECUTIVA"), False)

                                    If aCOMP_EJECUTIVA = True Then


                                        ' Calculo de Dias sobre los cuales se paga este concepto
                                        ' Whole keys of the comma-separated lists are matched; an
                                        ' empty key never matches. Exiting here leaves Total at 0
                                        ' and Exento and Gravado unchanged.
                                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                        mDiasGastosCiudad = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                                        vPercepciones = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total     ' Vacaciones + Dias de Comision + Dias de Paga Pendiente
                                        vDeducciones = .Item("DAUS").Total                                                    ' Faltas

                                        ' The days are DVIG + DVAC + DIASC + DPEND − DAUS, read
                                        ' from concept Totals that must already be set. DIASO is
                                        ' added next.
                                        mDiasGastosCiudad = .Item("DVIG").Total + vPercepciones - vDeducciones          ' Los dias de ausentismo se deben de restar 
                                        mDiasGastosCiudad += .Item("DIASO").Total                                       ' Se suman los dias sobre los cuales se genera el DIAS ORDINARIOS Sobre

                                        ' Absences larger than the paid days would go negative, so
                                        ' the count is floored at 0.
                                        If mDiasGastosCiudad <= 0 Then mDiasGastosCiudad = 0

                                        mUMA_Exento = 0.13

                                        ' This reduces to the reference × 1.3 × days, because 10 ×
                                        ' 30 / 30 × 0.13 = 1.3. Example: reference 100 and 15 days
                                        ' give 1950.
                                        mExento = UMA * 10 * 30 * mUMA_Exento / 30 * mDiasGastosCiudad
                                        mMonto = mTRABAJADOR.SueldoDiario * mUMA_Exento * mDiasGastosCiudad

                                        ' Example: a wage of 2000 over 15 days gives 2000 × 0.13 ×
                                        ' 15 = 3900, which is cut to the limit of 1950.
                                        If mMonto > mExento Then mMonto = mExento

                                        ' The computed amount is written to Cap2 as well as to
                                        ' Total.
                                        mCONCEPTOS.Item("13").Cap2 = mMonto
                                        mCONCEPTOS.Item("13").Total = mMonto
                                    End If
                                End If

                                ' In the manual path mMonto equals Cap1. If the computed path is
                                ' chosen but the worker lacks the flag, Gravado is 0.
                                mCONCEPTOS.Item("13").Exento = 0
                                mCONCEPTOS.Item("13").Gravado = mMonto
                            End If
                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' A captured Cap1 sets Total, which is fully taxed and added to PGR1. When not captured,
        ''' the prior Total is reused.
        ''' </summary>
        Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("13A").Capturado = True Then
                            .Item("13A").Total = .Item("13A").Cap1
                        End If

                        .Item("PGR1").Total += .Item("13A").Total
                        .Item("13A").Exento = 0
                        .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' The test is a nonzero Cap1, not the Capturado flag. A zero Cap1 keeps the prior Total,
        ''' which is still added to PGR1.
        ''' </summary>
        Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("14").Cap1 <> 0 Then
                            .Item("14").Total = .Item("14").Cap1
                        End If


                        .Item("PGR1").Total += .Item("14").Total
                        .Item("14").Exento = 0
                        .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Pays Cap1 days at double the daily wage, plus Cap2 as a flat amount. Example: Cap1 2,
        ''' wage 500 and Cap2 100 give 2100.
        ''' </summary>
        Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    ' A captured concept with Cap1 0 resets the day part to 0. An uncaptured one
                    ' still computes it from Cap1.
                    If .Item("15").Capturado = True Then

                        If .Item("15").Cap1 <> 0 Then
                            .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                        Else
                            .Item("15").Total = 0
                        End If
                    Else
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    End If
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
        ''' A captured concept pays Cap1 days at the daily wage, or the flat Cap2 when Cap1 is 0.
        ''' The whole amount is exempt and is not added to PGR1.
        ''' </summary>
        Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("16").Capturado = True Then
                            If .Item("16").Cap1 <> 0 Then
                                .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
                            Else
                                .Item("16").Total = .Item("16").Cap2
                            End If
                        End If
                        .Item("16").Exento = .Item("16").Total
                        .Item("16").Gravado = 0
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
            End Try
        End Function

        Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("16A").Capturado = True Then
                            .Item("16A").Total = .Item("16A").Cap1
                        End If

                        ' Cap2 is added even when the concept is not captured. In that case it is
                        ' added onto whatever Total already held.
                        .Item("16A").Total += .Item("16A").Cap2

                        .Item("PGR1").Total += .Item("16A").Total
                        .Item("16A").Exento = 0
                        .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Follows the same pattern as 16A: a captured Cap1 sets Total, Cap2 is always added, and
        ''' the result is fully taxed and added to PGR1.
        ''' </summary>
        Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("16B").Capturado = True Then
                            .Item("16B").Total = .Item("16B").Cap1
                        End If

                        .Item("16B").Total += .Item("16B").Cap2


                        .Item("PGR1").Total += .Item("16B").Total
                        .Item("16B").Exento = 0
                        .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Follows the same pattern as 16A and 16B, for concept 17B.
        ''' </summary>
        Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("17B").Capturado = True Then
                            .Item("17B").Total = .Item("17B").Cap1
                        End If

                        .Item("17B").Total += .Item("17B").Cap2


                        .Item("PGR1").Total += .Item("17B").Total
                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Recomputed on every call: Cap1 days at double wage plus Cap2. Exempt is half the total,
        ''' capped at five references when Cap1 is below 2 and at ten otherwise. Example: Cap1 3,
        ''' wage 400, reference 100 gives total 2400. Half is 1200, which exceeds 1000, so exempt is
        ''' 1000 and taxed is 1400.
        ''' </summary>
        Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim UMA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("17").Total = ((.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2) + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total

                        .Item("17").Exento = 0
                        If .Item("17").Cap1 < 2 Then

                            If .Item("17").Total / 2 > UMA * 5 Then .Item("17").Exento = UMA * 5 Else .Item("17").Exento = .Item("17").Total / 2

                        Else
                            If .Item("17").Total / 2 > UMA * 10 Then .Item("17").Exento = UMA * 10 Else .Item("17").Exento = .Item("17").Total / 2
                        End If
                        ' EX17 is overwritten, not added to, so it holds only this concept's
                        ' exempt amount.
                        .Item("EX17").Total = .Item("17").Exento

                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Mirrors p_17 for concept 18, with the same five or ten reference caps, and overwrites
        ''' EX18.
        ''' </summary>
        Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim UMA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("18").Total = ((.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2) + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total

                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > UMA * 5 Then .Item("18").Exento = UMA * 5 Else .Item("18").Exento = .Item("18").Total / 2
                        Else
                            If .Item("18").Total / 2 > UMA * 10 Then .Item("18").Exento = UMA * 10 Else .Item("18").Exento = .Item("18").Total / 2
                        End If

                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Cap2 takes precedence over Cap1 as the day count. Only the Cap1 path checks the
        ''' exclusion lists and the Sunday rest day. Exempt is capped at one reference per day.
        ''' Example: total 300 over 2 days with reference 100 gives exempt 200 and taxed 100.
        ''' </summary>
        Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Nothing is calculated unless at least one of Cap1 or Cap2 is nonzero, or the
                ' concept is captured.
                If mCON("19").Cap1 <> 0 Or mCON("19").Cap2 <> 0 Or mCON("19").Capturado = True Then

                    If mCON("19").Cap2 <> 0 Then
                        ' The premium is days × daily wage × the PrimaDominical factor.
                        mCON("19").Total = mCON("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                        ' This concept uses the Boolean Exento_UMA rather than the AplicaUma text.
                        Dim UMA As Double = IIf(mCON("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCON("19").Total > UMA * mCON("19").Cap2 Then 'se compara la prima dominical con el min de la UMA
                            Dim mExento As Double = UMA * mCON("19").Cap2 'se multiplica la uma por los dias
                            mCON("EX19").Total = mExento
                            mCON("19").Exento = mExento
                            mCON("19").Gravado = mCON("19").Total - mCON("19").Exento
                        Else
                            mCON("EX19").Total = mCON("19").Total
                            mCON("19").Exento = mCON("19").Total
                            mCON("19").Gravado = mCON("19").Total - mCON("19").Exento
                        End If

                    ElseIf mCON("19").Cap1 <> 0 Then

                        ' A key matches only where the list text contains it with a comma on each
                        ' side. The list itself is not wrapped in commas. Each exit clears
                        ' Capturado and leaves Total, Exento and EX19 unchanged.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then
                            mCON("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                            mCON("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
                            mCON("19").Capturado = False
                            Exit Function
                        End If

                        ' A Sunday rest day in either rest field exits the same way.
                        If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                            mCON("19").Capturado = False
                            Exit Function
                        End If

                        ' The total uses the same formula as the Cap2 path, with Cap1 as the day
                        ' count.
                        mCON("19").Total = mCON("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical


                        Dim UMA As Double = IIf(mCON("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCON("19").Total > UMA * mCON("19").Cap1 Then 'se compara la prima dominical con el min de la UMA
                            Dim mExento As Double = UMA * mCON("19").Cap1 'se multiplica la uma por los dias
                            mCON("EX19").Total = mExento
                            mCON("19").Exento = mExento
                            mCON("19").Gravado = mCON("19").Total - mCON("19").Exento
                        Else
                            mCON("EX19").Total = mCON("19").Total
                            mCON("19").Exento = mCON("19").Total
                            mCON("19").Gravado = mCON("19").Total - mCON("19").Exento

                        End If
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            End Try

        End Function


    End Class
End Namespace
