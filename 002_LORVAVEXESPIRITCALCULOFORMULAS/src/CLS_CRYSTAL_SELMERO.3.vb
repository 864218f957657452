' Computes payroll concept amounts for one worker in one period. Each method writes Total, Exento
' and Gravado on an entry of the concepts collection, keyed by concept code. Amounts come from the
' captured fields Cap1, Cap2 and Cap3, multiplied by SueldoDiario. Exempt parts are capped at
' multiples of the value from GetSalarioMinimo_ or gPARAMS02.SalarioMinimoDf. Several methods add
' into shared accumulator entries (PGR1, EXEN, EX10) or read entries filled by other steps (DVAC,
' DNOM, DAUS, and the Exento of 10, 17 and 18), so the caller's call order matters. Each method
' must run only once per calculation. Any exception is caught and shown in a message box instead
' of being raised.
Imports MINETRA.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Prices concept 10C only when it is captured: Cap1 units times a seventh of SueldoDiario,
    ''' doubled. It then splits the result into exempt and taxed parts. The exempt cap is five times
    ''' the GetSalarioMinimo_ value. The method reads the Exento already stored on 10, 17 and 18, so
    ''' those concepts must be computed first for that check to see current values.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DCONC As Double
        Dim SMGDF As Double
        Dim numSMGDF As Double
        Dim mPER As CLS_PERIODO
        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Try
            mPER = mPERIODO
            mCONCE = mCONCEPTOS
            TRAB = mTRABAJADOR

            If mCONCE("10C").Capturado Then
                ' For example, Cap1 = 3 and SueldoDiario = 700 give 3 × 100 × 2 = 600.
                mCONCE("10C").Total = mCONCE("10C").Cap1 * (TRAB.SueldoDiario / 7) * 2
                mCONCE("10C").Exento = 0
                mCONCE("10C").Gravado = 0

                'Salario minimo
                SMGDF = GetSalarioMinimo_(TRAB, mPER)
                numSMGDF = SMGDF * 5 'Tope de exento
                'Exento
                If mCONCE("10C").Total <> 0 Then

                    ' A worker whose daily wage does not exceed the minimum has the whole amount
                    ' exempt. Otherwise half is exempt, up to the cap. With a minimum of 100 the
                    ' cap is 500. A Total of 600 has a half of 300, which is under the cap, so 300
                    ' is exempt and 300 is taxed.
                    If TRAB.SueldoDiario <= SMGDF Then
                        mCONCE("10C").Exento = mCONCE("10C").Total
                        mCONCE("10C").Gravado = 0
                    Else
                        ' Si la mitad del total no rebasa el tope
                        If (mCONCE("10C").Total / 2) <= numSMGDF Then
                            mCONCE("10C").Exento = mCONCE("10C").Total / 2
                            mCONCE("10C").Gravado = mCONCE("10C").Total / 2
                        Else
                            mCONCE("10C").Exento = numSMGDF
                            mCONCE("10C").Gravado = mCONCE("10C").Total - numSMGDF
                        End If

                        ' This check runs only in the above-minimum branch. When the exempt
                        ' amounts of 10, 17 and 18 together exceed the cap, the split just made is
                        ' discarded.
                        DCONC = mCONCE("10").Exento + mCONCE("17").Exento + mCONCE("18").Exento
                        If DCONC > numSMGDF Then
                            ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                            mCONCE("10C").Exento = 0
                            mCONCE("10C").Gravado = mCONCE("10C").Total
                        End If
                    End If
                    ' Both accumulators are increased rather than overwritten. If this runs a
                    ' second time for the same collection, the 10C exemption is counted twice.
                    mCONCE("EX10").Total = mCONCE("EX10").Total + mCONCE("10C").Exento

                    mCONCE("EXEN").Total = mCONCE("EXEN").Total + mCONCE("10C").Exento

                End If

            End If

            Exit Function

        Catch ex As Exception
            ' On failure the message is shown and the function returns without a value. Fields
            ' already written before the error keep their new values.
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 12 takes the captured Cap1 as its amount, and all of it is taxed. PGR1 is increased
    ''' by Total even when 12 is not captured, so any Total already on the entry is also added.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACIONES GLOBALES
            If mCONCE("12").Capturado Then
                ' When the entry is not captured, Total keeps whatever value it already held.
                mCONCE("12").Total = mCONCE("12").Cap1
            End If

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("12").Total
            mCONCE("12").Exento = 0

            mCONCE("12").Gravado = mCONCE("12").Total - mCONCE("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    'CONCEPTO 13 ----------------------------------------------------------------------------------------------------
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 13 only for the company keys listed below. The amount comes either from
        ' a captured Cap1 or, for executives, from a daily percentage of SueldoDiario. That
        ' percentage result is capped per day by a multiple of gPARAMS02.SalarioMinimoDf.
        Dim PERIODOS As Integer
        Dim D13, DVIG, DVAC, DAUS As Double
        Dim SMGDF As Double
        Dim D13PORC As Double
        Dim Monto13 As Double
        Dim EsEjecutivo As Boolean = False

        Dim mPER As CLS_PERIODO
        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Dim rowsDATOSEXT As DataRow()
        Dim TipoNomina As String
        Try
            mPER = mPERIODO
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            '13.
            SMGDF = gPARAMS02.SalarioMinimoDf
            'PAGO DEL 13 PROVISIONAL COMPENSACION EJECUTIVA
            PERIODOS = mPER.Dias 'S7
            D13 = 0
            ' Total is reset to zero first, so every early exit below leaves concept 13 at 0.
            mCONCE("13").Total = D13

            ' ClaveCompania is trimmed before the comparison. Any other key skips the whole
            ' calculation, and Total stays at the 0 set above.
            If TRAB.ClaveCompania.Trim = "001" Or TRAB.ClaveCompania.Trim = "002" Or TRAB.ClaveCompania.Trim = "003" Or TRAB.ClaveCompania.Trim = "004" Or TRAB.ClaveCompania.Trim = "005" Then
                If mCONCEPTOS("13").Capturado Then

                    ' A nonzero Cap1 is used directly. With Cap1 zero, Cap3 = 1 requests the
                    ' executive calculation and any other Cap3 leaves 0. An uncaptured entry
                    ' always goes to the executive lookup.
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        D13 = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            'ES EJECUTIVO, BUSCAR DATOS
                            EsEjecutivo = True
                        Else
                            D13 = 0
                            mCONCEPTOS("13").Total = D13
                        End If
                    End If
                Else
                    'no esta capturado, buscar si es ejecutivo
                    EsEjecutivo = True
                End If

                'SI ES EJECUTIVO
                If EsEjecutivo = True Then
                    ' The worker key is put straight into the filter expression. Only the first
                    ' matching row is read.
                    rowsDATOSEXT = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim & "'")
                    EsEjecutivo = False
                    If rowsDATOSEXT.Length > 0 Then
                        ' A DBNull COMP_EJECUTIVA counts as not executive. The column value is
                        ' converted to Boolean, so it must hold a value that can be converted.
                        EsEjecutivo = IIf(Not IsDBNull(rowsDATOSEXT(0)("COMP_EJECUTIVA")), rowsDATOSEXT(0)("COMP_EJECUTIVA"), False)
                    End If
                    If EsEjecutivo = True Then
                        ' Keys are matched whole within the comma-separated parameter list. Leaving here
                        ' skips the Exento and Gravado assignments below, and Total stays at
                        ' the 0 set above.
                        If TRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If TRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        ' DVIG is computed here and then overwritten two statements later, so only
                        ' the value from the later assignment is used.
                        DVIG = mCONCE("DVIG").Total + mCONCE("DVAC").Total + mCONCE("SEPD").Total

                        DVAC = mCONCE("DVAC").Total + mCONCE("DIASC").Total + mCONCE("DPEND").Total

                        DAUS = mCONCE("DAUS").Total
                        ' Days worked = DVIG + (DVAC + DIASC + DPEND) − DAUS, plus DIASO, and
                        ' never below zero.
                        DVIG = mCONCE("DVIG").Total + DVAC - DAUS

                        'Añadimos los dias "DIASO"
                        DVIG = DVIG + mCONCE("DIASO").Total
                        If DVIG <= 0 Then
                            DVIG = 0
                        End If
                        D13PORC = 0.13
                        ' This reduces to 1.3 × the minimum per day. With a minimum of 100 and 15
                        ' days, the cap is 1,950.
                        Monto13 = SMGDF * 10 * 30 * 0.13 / 30
                        Monto13 = Monto13 * DVIG

                        ' SueldoDiario 2,000 over 15 days gives 2,000 × 0.13 × 15 = 3,900. That is
                        ' above the 1,950 cap, so D13 becomes 1,950.
                        D13 = TRAB.SueldoDiario * D13PORC * DVIG

                        If D13 > Monto13 Then
                            D13 = Monto13
                        End If

                        ' Cap2 keeps a copy of the computed amount alongside Total.
                        mCONCE("13").Cap2 = D13
                        mCONCE("13").Total = D13

                    End If
                End If

                ' Concept 13 is always fully taxed. Gravado uses D13, which matches Total on every
                ' path that reaches this line.
                mCONCE("13").Exento = 0
                mCONCE("13").Gravado = D13

            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try


    End Function
    '13A ----------------------------------------------------------------------------------------------------------
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACIONES EJECUTIVAS POR BANCO
            If mCONCE("13A").Capturado Then
                mCONCE("13A").Total = mCONCE("13A").Cap1
            End If

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("13A").Total
            mCONCE("13A").Exento = 0

            mCONCE("13A").Gravado = mCONCE("13A").Total - mCONCE("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    '14 ----------------------------------------------------------------------------------------------------------
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACIONES SALARIALES EVENTUALES
            If mCONCE("14").Cap1 <> 0 Then
                mCONCE("14").Total = mCONCE("14").Cap1
            End If

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("14").Total
            mCONCE("14").Exento = 0

            mCONCE("14").Gravado = mCONCE("14").Total - mCONCE("14").Exento
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function
    '15 ----------------------------------------------------------------------------------------------------------
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCE As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCE = mCONCEPTOS

            'COMPENSACIONES EVENTUALES, DOBLES Y DIAS FESTIVOS REALES EN DOMINGO
            If mCONCE("15").Capturado Then
                ' A captured entry with Cap1 zero gets 0. The uncaptured path uses the same
                ' formula, so Cap1 = 2 and SueldoDiario = 400 give 1,600 either way, before Cap2
                ' is added.
                If mCONCE("15").Cap1 <> 0 Then
                    mCONCE("15").Total = mCONCE("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCE("15").Total = 0
                End If
            Else
                mCONCE("15").Total = mCONCE("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            ' Cap2 is added after the day-based amount on every path. This is why an entry with
            ' Cap1 zero can still carry an amount.
            mCONCE("15").Total = mCONCE("15").Total + mCONCE("15").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("15").Total
            mCONCE("15").Exento = 0

            mCONCE("15").Gravado = mCONCE("15").Total - mCONCE("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ' CONCEPTOS 16 ------------------------------------------------------------------------------------------------
    'Función usada para el cálculo del concepto 16
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'DEVOLUCIONES
            If mCONCE("16").Capturado Then

                ' With Cap1 days it pays Cap1 × SueldoDiario. With Cap1 zero it takes Cap2 as a
                ' fixed amount. When not captured, the existing Total is kept and still made
                ' exempt.
                If mCONCE("16").Cap1 <> 0 Then

                    mCONCE("16").Total = mCONCE("16").Cap1 * TRAB.SueldoDiario
                Else
                    mCONCE("16").Total = mCONCE("16").Cap2

                End If
            End If

            mCONCE("16").Exento = mCONCE("16").Total
            mCONCE("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function
    '16A
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACION GRATIFICIACION SUBSIDIO BUCALTE
            If mCONCE("16A").Capturado Then
                mCONCE("16A").Total = mCONCE("16A").Cap1
            End If

            mCONCE("16A").Total = mCONCE("16A").Total + mCONCE("16A").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("16A").Total
            mCONCE("16A").Exento = 0

            mCONCE("16A").Gravado = mCONCE("16A").Total - mCONCE("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function
    '16B
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACION GRATIFICIACION SUBSIDIO BUCALTE
            If mCONCE("16B").Capturado Then
                mCONCE("16B").Total = mCONCE("16B").Cap1
            End If

            mCONCE("16B").Total = mCONCE("16B").Total + mCONCE("16B").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("16B").Total
            mCONCE("16B").Exento = 0

            mCONCE("16B").Gravado = mCONCE("16B").Total - mCONCE("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same calculation as 16A, applied to the 17B entry.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'COMPENSACION GRATIFICIACION SUBSIDIO BUCALTE
            If mCONCE("17B").Capturado Then
                mCONCE("17B").Total = mCONCE("17B").Cap1
            End If

            mCONCE("17B").Total = mCONCE("17B").Total + mCONCE("17B").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("17B").Total
            mCONCE("17B").Exento = 0

            mCONCE("17B").Gravado = mCONCE("17B").Total - mCONCE("17B").Exento
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------------------------
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Dim SMGDF As Double
        Dim mPER As CLS_PERIODO

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS
            mPER = mPERIODO
            SMGDF = GetSalarioMinimo_(TRAB, mPER)

            'FESTIVO TRABAJADO
            mCONCE("17").Total = mCONCE("17").Cap1 * TRAB.SueldoDiario * 2 + mCONCE("17").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("17").Total
            mCONCE("17").Exento = 0

            ' Fewer than 2 days caps the exemption at 5 × the minimum; 2 or more raise the cap to
            ' 10 ×. For example, Cap1 = 1 with SueldoDiario 300 gives Total 600 and half 300. With
            ' a minimum of 100 the cap is 500, so 300 is exempt.
            If mCONCE("17").Cap1 < 2 Then
                If (mCONCE("17").Total / 2) > (SMGDF * 5) Then
                    mCONCE("17").Exento = SMGDF * 5
                Else
                    mCONCE("17").Exento = mCONCE("17").Total / 2
                End If
            Else
                If (mCONCE("17").Total / 2) > (SMGDF * 10) Then
                    mCONCE("17").Exento = SMGDF * 10
                Else
                    mCONCE("17").Exento = mCONCE("17").Total / 2
                End If
            End If

            ' EX17 is overwritten, not accumulated, so it always reflects only the latest run.
            mCONCE("EX17").Total = mCONCE("17").Exento
            mCONCE("17").Gravado = mCONCE("17").Total - mCONCE("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 18 follows the same rules as concept 17, including the day-count cap and the gross
    ''' amount added to PGR1. It records its exemption in EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Dim SMGDF As Double
        Dim mPER As CLS_PERIODO

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS
            mPER = mPERIODO
            SMGDF = GetSalarioMinimo_(TRAB, mPER)

            'DESCANSO TRABAJADO
            mCONCE("18").Total = mCONCE("18").Cap1 * TRAB.SueldoDiario * 2 + mCONCE("18").Cap2

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("18").Total
            mCONCE("18").Exento = 0

            If mCONCE("18").Cap1 < 2 Then
                If (mCONCE("18").Total / 2) > (SMGDF * 5) Then
                    mCONCE("18").Exento = SMGDF * 5
                Else
                    mCONCE("18").Exento = mCONCE("18").Total / 2
                End If
            Else
                If (mCONCE("18").Total / 2) > (SMGDF * 10) Then
                    mCONCE("18").Exento = SMGDF * 10
                Else
                    mCONCE("18").Exento = mCONCE("18").Total / 2
                End If
            End If

            ' EX18 is overwritten with this run's exemption. p_10C_HORAS_EXTRAS_FIJAS_ later reads
            ' the Exento of 18 for its own cap.
            mCONCE("EX18").Total = mCONCE("18").Exento
            mCONCE("18").Gravado = mCONCE("18").Total - mCONCE("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 19 only when DVIG − DAUS is nonzero and the entry has some captured value.
    ''' Three cases are tried in order. If Cap3 is nonzero, Cap3 is the factor. Otherwise, if Cap2
    ''' is nonzero, gPARAMS02.PrimaDominical is the factor. Otherwise Cap1 is used with the same
    ''' parameter factor, after exclusion checks. In every case the exemption per unit is capped at
    ''' the GetSalarioMinimo_ value, and only the taxed excess goes to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc
        Dim SMGDF As Double
        Dim mPER As CLS_PERIODO

        Dim DMPMNT As Double

        Try
            TRAB = mTRABAJADOR
            mPER = mPERIODO
            mCONCE = mCONCEPTOS

            DMPMNT = mCONCE("DVIG").Total - mCONCE("DAUS").Total
            If DMPMNT <> 0 Then
                'PRIMA DOMINICAL
                If mCONCE("19").Cap1 <> 0 Or mCONCE("19").Cap2 <> 0 Or mCONCE("19").Cap3 <> 0 Or mCONCE("19").Capturado = True Then

                    If mCONCE("19").Cap3 <> 0 Then
                        ' Cap2 units × SueldoDiario × Cap3. For example, 2 × 500 × 0.25 = 250.
                        ' With a minimum of 100 the exempt cap is 200, so 200 is exempt, 50 is
                        ' taxed, and 50 goes to PGR1.
                        mCONCE("19").Total = mCONCE("19").Cap2 * TRAB.SueldoDiario * mCONCE("19").Cap3
                        SMGDF = GetSalarioMinimo_(TRAB, mPER)

                        If mCONCE("19").Total > (SMGDF * mCONCE("19").Cap2) Then

                            mCONCE("EX19").Total = SMGDF * mCONCE("19").Cap2
                            mCONCE("PGR1").Total = mCONCE("PGR1").Total + (mCONCE("19").Total - (SMGDF * mCONCE("19").Cap2))

                            mCONCE("19").Exento = SMGDF * mCONCE("19").Cap2
                            mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                        Else

                            ' When Total is within the cap, all of it is exempt and nothing is
                            ' added to PGR1.
                            mCONCE("EX19").Total = mCONCE("19").Total
                            mCONCE("19").Exento = mCONCE("19").Total
                            mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                        End If
                    Else

                        If mCONCE("19").Cap2 <> 0 Then

                            mCONCE("19").Total = mCONCE("19").Cap2 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical
                            SMGDF = GetSalarioMinimo_(TRAB, mPER)

                            If mCONCE("19").Total > (SMGDF * mCONCE("19").Cap2) Then

                                mCONCE("EX19").Total = SMGDF * mCONCE("19").Cap2
                                mCONCE("PGR1").Total = mCONCE("PGR1").Total + (mCONCE("19").Total - (SMGDF * mCONCE("19").Cap2))

                                mCONCE("19").Exento = SMGDF * mCONCE("19").Cap2
                                mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                            Else

                                mCONCE("EX19").Total = mCONCE("19").Total
                                mCONCE("19").Exento = mCONCE("19").Total
                                mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                            End If

                        Else
                            If mCONCE("19").Cap1 <> 0 Then
                                ' Each list is searched for ",key," in the parameter string as it
                                ' is stored. A match leaves the method early, which also skips the
                                ' EXEN update at the end.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRAB.TipoTrabajador.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRAB.ClavePuesto.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                ' A worker whose Descanso1 or Descanso2 is "DOMINGO" gets nothing
                                ' from this Cap1 path.
                                If TRAB.Descanso1.Trim = "DOMINGO" Or TRAB.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                mCONCE("19").Total = mCONCE("19").Cap1 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical
                                SMGDF = GetSalarioMinimo_(TRAB, mPER)

                                ' Here the cap is scaled by Cap1, not Cap2, because Cap1 holds the
                                ' units on this path.
                                If mCONCE("19").Total > (SMGDF * mCONCE("19").Cap1) Then

                                    mCONCE("EX19").Total = SMGDF * mCONCE("19").Cap1
                                    mCONCE("PGR1").Total = mCONCE("PGR1").Total + (mCONCE("19").Total - (SMGDF * mCONCE("19").Cap1))

                                    mCONCE("19").Exento = SMGDF * mCONCE("19").Cap1
                                    mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                                Else

                                    mCONCE("EX19").Total = mCONCE("19").Total
                                    mCONCE("19").Exento = mCONCE("19").Total
                                    mCONCE("19").Gravado = mCONCE("19").Total - mCONCE("19").Exento
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            ' EX19 is added to EXEN on every path that reaches here, including paths that did not
            ' set EX19. In that case whatever EX19 already held is added.
            mCONCE("EXEN").Total = mCONCE("EXEN").Total + mCONCE("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation pay for concept 20. A captured entry uses Cap1 days or the fixed amount in Cap2. An
    ''' uncaptured entry prices the days already stored in DVAC.Total. All of it is taxed and added
    ''' to PGR1.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCE As CLS_COLLECTION_CONCEPTOS
        Dim TRAB As CLS_TRABAJADORc

        Try
            TRAB = mTRABAJADOR
            mCONCE = mCONCEPTOS

            'VACACIONES
            If mCONCE("20").Capturado Then
                If mCONCE("20").Cap1 <> 0 Then
                    mCONCE("20").Total = mCONCE("20").Cap1 * TRAB.SueldoDiario
                    ' Captured days are copied into DVAC.Cap1. The uncaptured path does the
                    ' reverse and copies DVAC.Total into 20.Cap1, so both entries end up with the
                    ' same day count.
                    mCONCE("DVAC").Cap1 = mCONCE("20").Cap1
                Else
                    mCONCE("20").Total = mCONCE("20").Cap2
                End If
            Else

                ' With zero or negative DVAC days, the existing Total on 20 is left as it is.
                If mCONCE("DVAC").Total > 0 Then
                    mCONCE("20").Total = TRAB.SueldoDiario * mCONCE("DVAC").Total
                    mCONCE("20").Cap1 = mCONCE("DVAC").Total
                End If

            End If

            mCONCE("PGR1").Total = mCONCE("PGR1").Total + mCONCE("20").Total
            mCONCE("20").Exento = 0
            mCONCE("20").Gravado = mCONCE("20").Total - mCONCE("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prorates vacation days for the payroll period. It uses a per-day share, days from the
    ''' integration table divided by 365, times the period's paid days and SueldoDiario. The same
    ''' share is also written into concept 21 for a later step to use.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim anios, dias, feb As Integer
        Dim mConce As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim rowsTIPOINT As DataRow()
        Dim PorcA As Double
        Dim MontoVac As Double

        Try

            mConce = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            'SE OBTIENEN LOS FALTANTES X PROPOCIONALIDAD
            dias = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            feb = 0
            ' One extra day is added only when all five conditions hold. Those are a 31-day month,
            ' a Categoria starting with "Q", IsMesFin, a TipoTrabajador starting with "C", and
            ' PagoConfianza.
            If dias = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                feb = 1
            End If

            ' Seniority counts completed anniversaries plus the year in progress. Joining in
            ' December with a period ending the next January gives 0 + 1 = 1.
            anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            'SE OBTIENEN LOS DIAS PROPORCIONALIDAD
            rowsTIPOINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios & "'")
            dias = 0 'C23
            PorcA = 0 'C25
            MontoVac = 0
            If rowsTIPOINT.Length > 0 Then
                ' When no row matches the worker type and seniority, all three values stay 0 and
                ' concept 20A comes out as 0.
                dias = rowsTIPOINT(0)("dias_vacaciones") 'C23
                PorcA = rowsTIPOINT(0)("porcentaje_prima") 'C25
                ' dias is Integer, but / is floating-point division, so 12 days gives 12 / 365 ≈
                ' 0.032877 rather than 0.
                MontoVac = dias / 365
            End If

            'SE CALCULA LA PROPORCIONALIDAD DE VACACIONES
            mConce("21").Cap1 = MontoVac
            ' Concept 21 is marked captured here, and Cap1 carries the share for that later
            ' calculation.
            mConce("21").Capturado = True
            mConce("20A").Cap1 = MontoVac
            ' For example, a share of 0.032877 × (DNOM 15 + DPEND 0 + feb 1) × SueldoDiario 500 ≈
            ' 263.01. DNOM and DPEND must already be filled for this to be correct.
            mConce("20A").Total = MontoVac * (mConce("DNOM").Total + mConce("DPEND").Total + feb) * mTRAB.SueldoDiario

            ' None of 20A is exempt. Unlike concept 20, it is not added to PGR1.
            mConce("20A").Exento = 0 'SE GRAVA TODO
            mConce("20A").Gravado = mConce("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try


    End Function

End Class
