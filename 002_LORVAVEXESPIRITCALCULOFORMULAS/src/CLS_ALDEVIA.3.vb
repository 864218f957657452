' Computes payroll concept amounts for one worker and one period. Each method reads the concept
' collection by code, takes a captured amount from Cap1, Cap2 or Cap3 or derives one from the
' worker, the period, the global table gdtDATOsEXTRAS, gPARAMS02 or
' MOD_FUNCIONES.GetSalarioMinimo_, and writes Total, Exento and Gravado back into the same
' collection. Many methods also add their taxable part to the running accumulators PGR1, PGR2 or
' PGR3 with +=, so calling a method twice for one payroll counts it twice. Several methods read
' concepts that must already be filled in (DVIG, DVAC, SEPD, DIASF, RETA and the annual EX30).
' Every error is caught and shown in a message box, leaving whatever was already written in place,
' and no method assigns a return value.
Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_PERIODO As Integer
                Dim PERCEPCION As Double
                Dim dRows() As DataRow
                Dim TRAB As CLS_TRABAJADORc
                Dim PERI As CLS_PERIODO

                TRAB = mTRABAJADOR
                PERI = mPERIODO

                '------------------------------------
                DIAS_PERIODO = IIf(Mid(PERI.Categoria, 1, 1) = "S", 7, 15)
                ' A captured concept with Cap1 at zero keeps whatever Total it already had; Cap2
                ' and Cap3 are not looked at here.
                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        .Item("23").Total = .Item("23").Cap1 / DIAS_PERIODO * .Item("DVIG").Total
                    End If
                Else
                    ' Single quotes in the key are doubled so the DataTable filter reads the key
                    ' as one literal. Only the first matching row is used.
                    dRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim.Replace("'", "''") & "'")
                    If dRows.Length > 0 Then
                        ' A DBNull in vales_despensa counts as 0. When no row matches, Total is
                        ' not assigned at all and keeps its previous value.
                        PERCEPCION = IIf(Not IsDBNull(dRows(0)("vales_despensa")), dRows(0)("vales_despensa"), 0)
                        PERCEPCION = PERCEPCION / DIAS_PERIODO
                        .Item("23").Total = PERCEPCION * .Item("DVIG").Total
                    End If
                End If
                '------------------------------------
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 wins. If all three are zero, Total is
                ' left as it was. Capturado is not checked.
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' Because the concept is fully taxable, the whole Total is added to PGR1.
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same Cap1, Cap2, Cap3 precedence as concept 24, and an all-zero
                ' capture leaves Total unchanged.
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same precedence as concept 24, and the full amount feeds PGR1 as
                ' taxable.
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same precedence as concept 24, and the full amount feeds PGR1 as
                ' taxable.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EXENTO As Double

            ' Here a captured Cap1 is a number of days multiplied by SueldoDiario, while Cap2 is
            ' taken as a ready amount; Cap3 is ignored.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' An uncaptured concept still uses Cap1 as days, so a zero Cap1 yields a zero
                ' Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt ceiling is 30 times the minimum wage, less what EX30 has already
            ' accumulated this year, floored at zero. Example: a minimum wage of 200 gives 6000,
            ' and with 4000 accumulated only 2000 remains.
            EXENTO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            EXENTO = EXENTO - mANUALES.Item("EX30").AcumuladoAnual
            EXENTO = IIf(EXENTO < 0, 0, EXENTO)

            ' Continuing the example, a Total of 5000 sets EX30 and Exento to 2000 and Gravado to
            ' 3000, and adds 3000 to PGR2. A Total of 1500 is fully exempt and adds 0.
            If mCONCEPTOS.Item("30").Total > EXENTO Then
                mCONCEPTOS.Item("EX30").Total = EXENTO
                ' Only the taxable excess over the exemption reaches PGR2.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = EXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole amount fits under the ceiling, so EX30 takes all of it and the
                ' addition to PGR2 is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADOR
                Dim PERI As CLS_PERIODO
                Dim DIAS, DIAS2 As Integer
                Dim FECHA_INI As Date
                Dim PropAnual As Double
                Dim AGUINALDO As Double
                Dim DT_RETROACTIVO As DataTable
                Dim FORMULA_RET As String
                Dim ROW_RET() As DataRow
                Dim DIAS_RETRO As Integer
                Dim EXE As Double

                TRAB = mTRABAJADOR
                PERI = mPERIODO

                ' Unlike p_30_AGUINALDO_, a captured Cap1 here is an amount rather than days.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    ' The count starts on January 1 of the year from the system clock, not the
                    ' period's year. Day and month are both 01, so their order in the string does
                    ' not matter.
                    FECHA_INI = "01/01/" & Now.Year.ToString

                    ' A worker who started later in the year counts from their FechaIngreso
                    ' instead.
                    If TRAB.FechaIngreso >= FECHA_INI Then
                        FECHA_INI = TRAB.FechaIngreso
                    End If

                    ' When GetAusentismos returns Nothing, DIAS_RETRO keeps its default of 0 and
                    ' no days are removed.
                    DT_RETROACTIVO = TRAB.GetAusentismos
                    If DT_RETROACTIVO IsNot Nothing Then
                        ' Dates are written as MM/dd/yyyy between # signs, the form DataTable
                        ' expressions read as date literals. Both ends are inclusive, and only
                        ' absence types F, P, X and S are counted.
                        FORMULA_RET = "(fecha_ausentismo>=#" & Format(FECHA_INI, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(TRAB.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ROW_RET = DT_RETROACTIVO.Select(FORMULA_RET)
                        ' Each matching absence row removes one day.
                        DIAS_RETRO = ROW_RET.Length
                    End If

                    ' DateDiff counts day boundaries, so the +1 below makes the range inclusive of
                    ' both ends.
                    DIAS2 = DateDiff(DateInterval.Day, FECHA_INI, TRAB.FechaBaja)

                    DIAS2 -= DIAS_RETRO

                    ' If FechaBaja falls before the start date, the worker gets zero days instead
                    ' of a negative count.
                    If TRAB.FechaBaja >= FECHA_INI Then
                        DIAS2 += 1
                    Else
                        DIAS2 = 0
                    End If


                    ' The yearly entitlement in days is spread over 365 calendar days. Example:
                    ' start January 1, FechaBaja March 31 of a non-leap year, and 2 absences give
                    ' 89 - 2 + 1 = 88 days.
                    PropAnual = TRAB.PrestacionAguinaldo / 365
                    DIAS = DIAS2


                    '------------------------------------
                    AGUINALDO = PropAnual * DIAS * TRAB.SueldoDiario
                    ' Continuing the example, a PrestacionAguinaldo of 15 stores 15 / 365 * 88 ≈
                    ' 3.616 days in Cap1, overwriting any captured value. With a SueldoDiario of
                    ' 300, Total comes to about 1084.93.
                    .Item("30").Cap1 = PropAnual * DIAS
                    .Item("30").Total = AGUINALDO
                End If

                ' This applies the same exemption as p_30_AGUINALDO_: 30 minimum wages less the
                ' year's EX30, never below zero.
                EXE = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                EXE = EXE - mANUALES.Item("EX30").AcumuladoAnual
                EXE = IIf(EXE < 0, 0, EXE)

                If .Item("30").Total > EXE Then
                    .Item("EX30").Total = EXE
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = EXE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim EXE As Double
                Dim TRAB As CLS_TRABAJADORc
                Dim PERI As CLS_PERIODO

                TRAB = mTRABAJADOR
                PERI = mPERIODO

                ' An uncaptured concept keeps the Total set elsewhere and only has its exemption
                ' split here.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The exemption is 15 minimum wages per call, with no annual accumulation
                ' subtracted. Example: a minimum wage of 200 gives 3000, so a Total of 5000 puts
                ' 3000 in EX31 and adds 2000 to PGR3.
                EXE = MOD_FUNCIONES.GetSalarioMinimo_(TRAB, PERI) * 15

                If .Item("31").Total > EXE Then
                    .Item("EX31").Total = EXE
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = EXE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' A Total at or under the ceiling is fully exempt, so PGR3 gains 0.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same precedence as concept 24, and an all-zero capture keeps the
                ' existing Total.
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                ' The full amount is added to PGR1, since Exento is 0.
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This uses the same precedence as concept 24, and the full amount feeds PGR1.
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 and Cap2 are considered, and a captured concept with both at zero is
                ' reset to 0. An uncaptured concept keeps its prior Total.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' The whole amount goes to PGR2, not PGR1, and none of it is exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim TRAB As CLS_TRABAJADORc

            TRAB = mTRABAJADOR
            CONCEPTO = mCONCEPTOS.Item("40")

            Dim dRows() As DataRow
            Dim PREMIO As Double

            ' A captured premium takes the first non-zero of Cap1, Cap2 and Cap3, or 0.
            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else

                ' This reads the p_puntualidad column for the worker. With no matching row or a
                ' DBNull value, PREMIO stays 0, and Total is still set to 0.
                dRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim.Replace("'", "''") & "'")
                If dRows.Length > 0 Then
                    PREMIO = IIf(Not IsDBNull(dRows(0)("p_puntualidad")), dRows(0)("p_puntualidad"), 0)
                End If
                ' Any DIASF or RETA in the period cancels the premium; both totals must already be
                ' computed.
                If mCONCEPTOS.Item("DIASF").Total > 0 Or mCONCEPTOS.Item("RETA").Total > 0 Then
                    PREMIO = 0
                End If
                CONCEPTO.Total = PREMIO
            End If

            ' The premium is fully taxable but, unlike the concepts above, it is not added to any
            ' PGR accumulator here.
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim TRAB As CLS_TRABAJADORc

            TRAB = mTRABAJADOR
            CONCEPTO = mCONCEPTOS.Item("41")

            Dim dRows() As DataRow
            Dim PREMIO As Double

            If CONCEPTO.Capturado Then

                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else

                ' This reads the p_asistencia column for the worker; a missing row or a DBNull
                ' value leaves a premium of 0.
                dRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim.Replace("'", "''") & "'")
                If dRows.Length > 0 Then
                    PREMIO = IIf(Not IsDBNull(dRows(0)("p_asistencia")), dRows(0)("p_asistencia"), 0)
                End If
                ' Only DIASF cancels this premium; RETA does not.
                If mCONCEPTOS.Item("DIASF").Total > 0 Then
                    PREMIO = 0
                End If
                CONCEPTO.Total = PREMIO
            End If

            ' The premium is fully taxable and is not added to a PGR accumulator here.
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim PERI As CLS_PERIODO
                Dim TRAB As CLS_TRABAJADORc
                Dim DIAS_PERIODO As Integer
                Dim DIAS_NOMINA As Integer
                Dim SALARIO_MINIMO As Double
                Dim FONDO_AHORRO As Double
                Dim FONDO_TOPADO As Double
                Dim CONCEPTO_FONDO As Double

                PERI = mPERIODO
                TRAB = mTRABAJADOR

                ' A captured fund takes Cap1 as its Total, and Exento and Gravado are left
                ' untouched in this branch.
                If mCONCEPTOS.Item("42").Capturado Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                Else
                    SALARIO_MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(TRAB, PERI)

                    ' The cap is 10 minimum wages over a month of 30.4166 days at 13%, halved.
                    ' Example: a minimum wage of 200 gives 200 * 30.4166 * 10 * 0.13 / 2 ≈
                    ' 3954.16.
                    FONDO_TOPADO = SALARIO_MINIMO * 30.4166 * 10 * 0.13

                    FONDO_TOPADO = FONDO_TOPADO / 2

                    DIAS_PERIODO = PERI.Dias
                    ' The sum of these day totals is rounded to a whole number when stored in the
                    ' Integer.
                    DIAS_NOMINA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                    ' The rate depends only on the first letter of TipoTrabajador: "S" selects
                    ' FondoAhorroSp, and anything else selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        CONCEPTO_FONDO = gPARAMS02.FondoAhorroSp
                    Else
                        CONCEPTO_FONDO = gPARAMS02.FondoAhorroCp
                    End If

                    ' The full-period amount is tested against the cap, while the amount paid
                    ' below scales by the days actually in the payroll.
                    FONDO_AHORRO = TRAB.SueldoDiario * DIAS_PERIODO * CONCEPTO_FONDO

                    ' Example: a SueldoDiario of 1000 over 15 days at 0.13 gives 1950, under
                    ' 3954.16, so it pays 1000 * 0.13 * DIAS_NOMINA. At 3000 a day the full period
                    ' would be 5850, so it pays 3954.16 / 15 per payroll day instead.
                    If FONDO_AHORRO <= FONDO_TOPADO Then
                        FONDO_AHORRO = TRAB.SueldoDiario * CONCEPTO_FONDO * DIAS_NOMINA
                    Else
                        FONDO_AHORRO = FONDO_TOPADO / DIAS_PERIODO * DIAS_NOMINA
                    End If

                    mCONCEPTOS.Item("42").Total = FONDO_AHORRO

                    'los conceptos 42 y 43 no aplican para el neto del empleado
                    .Item("EX42").Total = FONDO_AHORRO
                    ' The whole fund is exempt, so Gravado is 0, and nothing is added to a PGR
                    ' accumulator.
                    .Item("42").Exento = FONDO_AHORRO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The With block works on concept 42A itself. Uncaptured interest keeps its existing
            ' Total.
            With mCONCEPTOS.Item("42A")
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

                ' Exento and Gravado are both set to 0 whatever the Total, so this amount adds
                ' nothing taxable or exempt.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' A captured refund takes the first non-zero of Cap1, Cap2 and Cap3, or 0. An
            ' uncaptured one keeps its Total.
            With mCONCEPTOS.Item("44")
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


                ' As with 42A, both Exento and Gravado are zeroed, and no accumulator is touched.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
End Class
