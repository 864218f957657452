' Computes payroll earning concepts for one worker in one period. Each method reads the captured
' values and settings of a concept from the shared concept collection and writes back its Total,
' Exento and Gravado. Most methods also add an amount to the running accumulator PGR1 or PGR2, so
' running one of them twice in the same calculation adds its amount twice. The p_30 and p_31
' methods exempt part of their amount up to a cap built from UMA_Diario or SalarioMinimoDf in
' gPARAMS02, and record that part in EX30 or EX31. None of the functions returns a value: results
' exist only in the collection, and exceptions are shown in a message box and not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CLASES

Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MODULO
Imports LORVAVEX.ZALBENO.RECURSOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_DRATEREL_514
        Implements I_FORMULARIO


#Region "FUNCIONES DE CONCEPTOS"
        ' AYUDA GASOLINA
        Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' When concept 27B is captured, its Total becomes Cap1. Otherwise Total is not cleared
            ' here, so whatever value it already held is the one added to PGR1. The whole amount
            ' is taxable: Exento is forced to 0, so Gravado equals Total.
            Try
                With mCONCEPTOS

                    If .Item("27B").Capturado Then
                        .Item("27B").Total = .Item("27B").Cap1
                    End If

                    .Item("PGR1").Total += .Item("27B").Total
                    .Item("27B").Exento = 0
                    .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                ' The exception is only displayed, so the calculation continues with whatever was
                ' already written. PGR1 may already include the amount while Exento and Gravado
                ' were not yet updated.
                MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)

            End Try

        End Function

        ' AYUDA TRANSPORTE
        Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim miPeriodo As CLS_PERIODO = mPERIODO

                    ' Clearing Total first means an uncaptured 27D contributes 0 to PGR1 rather
                    ' than a value left over from an earlier pass. 27E, 28, 29 and 29B follow the
                    ' same pattern.
                    .Item("27D").Total = 0

                    If .Item("27D").Capturado Then
                        .Item("27D").Total = .Item("27D").Cap1
                    End If

                    ' PGR1 is a sum shared with the other concept methods. It is only added to
                    ' here, never reset, so a second call in one calculation counts 27D twice.
                    .Item("PGR1").Total += .Item("27D").Total
                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)

            End Try

        End Function

        'UTILES ESCOLARES
        Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim miPeriodo As CLS_PERIODO = mPERIODO

                    .Item("27E").Total = 0

                    If .Item("27E").Capturado Then
                        .Item("27E").Total = .Item("27E").Cap1
                    End If

                    .Item("PGR1").Total += .Item("27E").Total
                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)

            End Try

        End Function

        ' AYUDA DE DEFUNCION
        Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim miPeriodo As CLS_PERIODO = mPERIODO

                    .Item("28").Total = 0

                    If .Item("28").Capturado Then
                        .Item("28").Total = .Item("28").Cap1
                    End If

                    .Item("PGR1").Total += .Item("28").Total
                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)

            End Try

        End Function

        ' BONO
        Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim miPeriodo As CLS_PERIODO = mPERIODO

                    .Item("29").Total = 0

                    ' Capturado decides between the captured Cap1 and the 0 set above. Cap2 and
                    ' Cap3 are not read here, unlike in p_29_OTRAS_PERCEPCIONES_.
                    If .Item("29").Capturado Then
                        .Item("29").Total = .Item("29").Cap1
                    End If

                    .Item("PGR1").Total += .Item("29").Total
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_29_BONO_ : " & Ex.Message)

            End Try

        End Function
        ' BONO
        Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim miPeriodo As CLS_PERIODO = mPERIODO

                    .Item("29B").Total = 0

                    If .Item("29B").Capturado Then
                        .Item("29B").Total = .Item("29B").Cap1
                    End If

                    .Item("PGR1").Total += .Item("29B").Total
                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)

            End Try

        End Function
        ' OTRAS PERCEPCIONES DF
        Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS

                    ' Writes the same concept 29 as p_29_BONO_, but without checking Capturado and
                    ' without resetting Total. The first nonzero of Cap1, Cap2 and Cap3 wins: Cap1
                    ' 0, Cap2 250, Cap3 400 gives Total 250. When all three are zero, Total keeps
                    ' its previous value, and that value is added to PGR1.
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

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)

            End Try

        End Function

        ' AGUINALDO
        Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Sets concept 30 from captured or default values, then splits it against a 30-day
            ' exempt cap reduced by the year's accumulated EX30. The exempt part goes to EX30 and
            ' only the taxable part is added to PGR2.
            Try
                With mCONCEPTOS


                    If .Item("30").Capturado Then

                        If .Item("30").Cap1 <> 0 Then
                            ' For a captured concept, Cap1 is a number of days multiplied by
                            ' SueldoDiario, so Cap1 10 with SueldoDiario 500 gives 5000. Only when
                            ' Cap1 is 0 is Cap2 taken as a ready amount.
                            .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else

                        ' When not captured, Cap1 is still read as days, so a Cap1 of 0 gives
                        ' Total 0.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' The cap is 30 days of UMA_Diario or of SalarioMinimoDf, chosen by the
                    ' Exento_UMA flag of concept 30. IIf evaluates both arguments before picking
                    ' one.
                    Dim EX30 As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                    ' Comparing the text forms makes a cap exactly used up by the annual
                    ' accumulation give 0, even when the two doubles differ in digits CStr does
                    ' not show. Otherwise the remaining room is the cap minus what EX30 has
                    ' accumulated in the year.
                    If CStr(EX30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                        EX30 = 0
                    Else
                        EX30 = EX30 - mANUALES.Item("EX30").AcumuladoAnual
                    End If

                    ' An accumulation above the cap leaves a negative remainder; clamping it to 0
                    ' makes the whole amount taxable.
                    EX30 = IIf(EX30 <= 0, 0, EX30)

                    ' With a cap of 3000 and 1000 already exempt this year, EX30 is 2000. A Total
                    ' of 2500 gives Exento 2000 and Gravado 500, and adds 500 to PGR2. A Total of
                    ' 1500 takes the other branch: it is fully exempt and adds 0 to PGR2.
                    If .Item("30").Total > EX30 Then
                        .Item("EX30").Total = EX30
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = EX30
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)

            End Try

        End Function


        ' AGUINALDO NOMINA
        Public Overridable Function p_30_AGUINALDONOM_(
                                                   ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                                   )
            ' Concept 30 comes either from the captured Cap1 amount or, when not captured, from a
            ' yearly-days factor looked up in dbTIPOSINTEGRACION by worker type and seniority. The
            ' factor is applied to the days paid and the daily salary, and the result is split
            ' against the remaining cap.
            Try
                With mCONCEPTOS

                    Dim xCAT As CLS_CONCEPTO = mCONCEPTOS("30") 'Aguinaldo

                    Dim diasAguinaldo As Integer
                    Dim factorAguinaldo As Double
                    Dim vUMA As Double
                    vUMA = IIf(xCAT.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This variant applies the 30-day exempt cap less the annual accumulated
                    ' exemption. It does not add its taxable part to PGR2.
                    Dim EX30 As Double = vUMA * 30 - mANUALES.Item("EX30").AcumuladoAnual
                    EX30 = IIf(EX30 <= 0, 0, EX30)

                    ' The month length comes from the period's start date, so a period starting in
                    ' a 31-day month counts as 31 wherever it ends.
                    Dim diasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    If xCAT.Capturado Then
                        xCAT.Total = xCAT.Cap1

                        ' The test is strict, but equality gives the same result through the else
                        ' branch: Exento equals EX30, which equals Total, and Gravado is 0.
                        If EX30 > xCAT.Total Then
                            xCAT.Exento = xCAT.Total
                            xCAT.Gravado = 0
                        Else
                            xCAT.Exento = EX30
                            xCAT.Gravado = xCAT.Total - EX30
                        End If

                        ' EX30 in the current collection receives this period's exempt part, while
                        ' the cap above was reduced by the AcumuladoAnual of EX30 in mANUALES.
                        .Item("EX30").Total = xCAT.Exento
                    Else

                        Dim vacacionAdelantada As Integer = 0

                        ' One extra day is added to the paid days only when all five conditions
                        ' hold. VB And does not short-circuit, so every condition is evaluated on
                        ' each call.
                        If diasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            vacacionAdelantada = 1
                        End If

                        ' DateDiff by year counts calendar-year boundaries between the hire date
                        ' and the period end, not completed years, and the + 1 makes the first
                        ' year 1. A hire in the last month of one year with a period ending in the
                        ' first month of the next gives 1 + 1 = 2.
                        Dim anios As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Single quotes in the worker type are doubled so they cannot close the
                        ' string literal inside the DataTable filter expression.
                        Dim tR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anios & "'")
                        ' With no matching row, diasAguinaldo and factorAguinaldo stay 0, so
                        ' Total, Exento and Gravado all become 0. When several rows match, only
                        ' the first is used.
                        If tR.Length > 0 Then
                            diasAguinaldo = tR(0).Item("dias_aguinaldo")
                            factorAguinaldo = diasAguinaldo / 365
                        End If

                        ' Cap1 is overwritten with the factor, so after an uncaptured run it holds
                        ' the factor rather than a captured amount.
                        xCAT.Cap1 = factorAguinaldo
                        ' With 15 yearly days, the factor is 15 / 365 ≈ 0.0411. With DNOM 15,
                        ' DPEND 0 and the extra day, that gives 16 days, and SueldoDiario 500
                        ' makes the Total ≈ 0.0411 × 16 × 500 ≈ 328.77.
                        xCAT.Total = factorAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + vacacionAdelantada) * mTRABAJADOR.SueldoDiario

                        If EX30 > xCAT.Total Then
                            xCAT.Exento = xCAT.Total
                            xCAT.Gravado = 0
                        Else
                            xCAT.Exento = EX30
                            xCAT.Gravado = xCAT.Total - EX30
                        End If

                        .Item("EX30").Total = xCAT.Exento
                    End If

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_30_AGUINALDONOM_ : " & Ex.Message)

            End Try

        End Function

        ' PTU
        Public Function p_31_PTU_PAGO_(
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                        )
            ' When captured, concept 31 takes the first nonzero of Cap1, Cap2 and Cap3. When not
            ' captured, Total keeps its existing value. Unlike p_30_AGUINALDO_, the 15-day cap is
            ' not reduced by any annual accumulation.
            Try

                Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim miPERIODO As CLS_PERIODO = mPERIODO
                Dim miCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                With miCONCEPTOS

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


                    Dim xEXTRA As Double = IIf(miCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' A daily value of 100 gives a cap of 1500. A Total of 2000 then gives EX31
                    ' 1500, Exento 1500 and Gravado 500, and adds 500 to PGR2. A Total of 1000 is
                    ' fully exempt and adds 0.
                    If miCONCEPTOS.Item("31").Total > xEXTRA Then
                        miCONCEPTOS.Item("EX31").Total = xEXTRA
                        miCONCEPTOS.Item("PGR2").Total += (miCONCEPTOS.Item("31").Total - miCONCEPTOS.Item("EX31").Total)
                        miCONCEPTOS.Item("31").Exento = xEXTRA
                        miCONCEPTOS.Item("31").Gravado = miCONCEPTOS.Item("31").Total - miCONCEPTOS.Item("31").Exento
                    Else
                        miCONCEPTOS.Item("EX31").Total = miCONCEPTOS.Item("31").Total
                        miCONCEPTOS.Item("PGR2").Total += (miCONCEPTOS.Item("31").Total - miCONCEPTOS.Item("EX31").Total)
                        miCONCEPTOS.Item("31").Exento = miCONCEPTOS.Item("31").Total
                        miCONCEPTOS.Item("31").Gravado = miCONCEPTOS.Item("31").Total - miCONCEPTOS.Item("31").Exento
                    End If

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)

            End Try

        End Function

        ' GRATIFICACION ESPECIAL
        Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS

                    If .Item("31A").Capturado Then
                        .Item("31A").Total = .Item("31A").Cap1
                    End If

                    .Item("PGR1").Total += .Item("31A").Total
                    .Item("31A").Exento = 0
                    .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)

            End Try

        End Function
        ' GRATIF RETIRO
        Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' When captured, the first nonzero of Cap1 and Cap2 becomes Total; Cap3 is not read.
            ' When not captured, Total is kept. The whole amount goes to PGR2 rather than PGR1 and
            ' is fully taxable.
            Try
                With mCONCEPTOS

                    If mCONCEPTOS.Item("32B").Capturado Then

                        If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                        ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If

                    .Item("PGR2").Total += .Item("32B").Total
                    mCONCEPTOS.Item("32B").Exento = 0
                    mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

                End With ' MCONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)

            End Try

        End Function

        ' Premio de puntualidad
        Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Concept 40 ends up fully taxable, and this method adds nothing to PGR1 or PGR2. A
            ' captured amount is taken as is, while a computed one depends on CategoriaFactor and
            ' the gPARAMS02 settings and is then capped.
            Try
                Dim xCAT As CLS_CONCEPTO
                Dim valorDF As Double
                Dim valorSM As Double
                Dim valorDNOM As Double
                Dim EXENTO As Double

                With mTRABAJADOR

                    ' Only the exact text SI selects UMA_Diario. Any other value, including a
                    ' lowercase one, selects SalarioMinimoDf.
                    valorDF = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    valorSM = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    valorDNOM = mCONCEPTOS.Item("DNOM").Total
                    ' EXENTO serves only as an upper limit on the computed Total: the daily value
                    ' times the DNOM days, for example 100 × 15 = 1500. The exempt part itself is
                    ' set to 0 further down.
                    EXENTO = (valorDF) * valorDNOM

                    xCAT = mCONCEPTOS.Item("40") 'premio de puntualidad

                    If xCAT.Capturado Then

                        If xCAT.Cap1 <> 0 Then
                            xCAT.Total = xCAT.Cap1
                        ElseIf xCAT.Cap2 <> 0 Then
                            xCAT.Total = xCAT.Cap2
                        ElseIf xCAT.Cap3 <> 0 Then
                            xCAT.Total = xCAT.Cap3
                        Else
                            xCAT.Total = 0
                        End If

                    Else
                        ' For category C, a positive Cp is a per-day factor on the daily value;
                        ' otherwise a positive Cc is a fixed amount. Daily value 100, Cp 0.1, DVIG
                        ' 15 and DAUS 1 give 100 × 0.1 × 14 = 140. If neither setting is positive,
                        ' Total is not assigned and keeps its previous value.
                        If .CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                xCAT.Total = valorDF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                xCAT.Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        Else
                            ' Other categories try Sp as a per-day factor first, and otherwise use
                            ' Sc as an amount spread over 15 days. Sc 300 with 14 days present
                            ' gives 300 / 15 × 14 = 280.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                xCAT.Total = valorDF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                xCAT.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only to computed amounts; a captured amount is taken
                        ' without limit.
                        If xCAT.Total >= EXENTO Then
                            xCAT.Total = EXENTO
                        End If

                    End If

                    xCAT.Exento = 0
                    xCAT.Gravado = (xCAT.Total - xCAT.Exento)


                End With ' MTRABAJADOR

            Catch Ex As Exception

                MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)

            End Try

        End Function

        ' Premio puntualidad A
        Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' When captured, 40B is Cap1. Otherwise fixed amounts are chosen by company, branch
            ' and position-key prefix, and the result is added to PGR1 as fully taxable. When no
            ' rule matches, Total is not assigned here and keeps its previous value.
            Try

                Dim miCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim FALTAS As Double

                With miCONCEPTOS
                    If .Item("40B").Capturado Then
                        .Item("40B").Total = .Item("40B").Cap1
                    Else
                        ' FALTAS is the DAUS days beyond DIAST, floored at 0: DAUS 3 with DIAST 1
                        ' gives 2, and DAUS 1 with DIAST 3 gives 0.
                        FALTAS = .Item("DAUS").Total - .Item("DIAST").Total
                        FALTAS = IIf(FALTAS < 0, 0, FALTAS)

                        'BASE FIJA
                        If miTRABAJADOR.ClaveCompania.Trim = "001" And Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 300
                        End If

                        'BASE PROGRAMACION
                        If miTRABAJADOR.ClaveCompania.Trim = "001" And Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            .Item("40B").Total = 200
                        End If

                        ' A position key cannot start with 188 or 187 and also with 32, so for
                        ' company 001 at most one of these three amounts is set.
                        If miTRABAJADOR.ClaveCompania.Trim = "001" And Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            .Item("40B").Total = 200
                        End If

                        ' This check runs after the amounts are set, so any FALTAS above 0 cancels
                        ' them for these company 001 positions. A fractional value such as 0.5
                        ' also cancels them.
                        If miTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If FALTAS > 0 Then
                                .Item("40B").Total = 0
                            End If
                        End If

                        ' Company 005, branch 012 is not covered by the FALTAS check above, so its
                        ' 100 is paid regardless of absences.
                        If miTRABAJADOR.ClaveCompania.Trim = "005" And miTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(miTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 100
                        End If
                    End If

                    .Item("PGR1").Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End With ' CONCEPTOS

            Catch Ex As Exception

                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Ex.Message)

            End Try

        End Function


        ' Premio asistencia
        Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Follows p_40_PremioPuntualidad for concept 41 using the PremioAsistencia settings.
            ' The cap on computed amounts and the zero exempt part are the same, and it likewise
            ' adds nothing to PGR1 or PGR2.
            Try
                Dim xCAT As CLS_CONCEPTO
                Dim valorDF As Double
                Dim valorSM As Double
                Dim valorDNOM As Double
                Dim EXENTO As Double

                With mTRABAJADOR

                    valorDF = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    valorSM = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    valorDNOM = mCONCEPTOS.Item("DNOM").Total
                    EXENTO = (valorDF) * valorDNOM

                    xCAT = mCONCEPTOS.Item("41") 'premio de asistencia

                    If xCAT.Capturado Then

                        If xCAT.Cap1 <> 0 Then
                            xCAT.Total = xCAT.Cap1
                        ElseIf xCAT.Cap2 <> 0 Then
                            xCAT.Total = xCAT.Cap2
                        ElseIf xCAT.Cap3 <> 0 Then
                            xCAT.Total = xCAT.Cap3
                        Else
                            xCAT.Total = 0
                        End If

                    Else
                        If .CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                xCAT.Total = valorDF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                xCAT.Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else
                            ' Here the order is reversed from p_40_PremioPuntualidad: a positive
                            ' Sc, spread over 15 days, wins over Sp. When both are set, Sp is not
                            ' used.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                xCAT.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                xCAT.Total = valorDF * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' As in concept 40, only the computed Total is limited to the daily value
                        ' times DNOM; a captured amount passes unchanged.
                        If xCAT.Total >= EXENTO Then
                            xCAT.Total = EXENTO
                        End If

                    End If

                    xCAT.Exento = 0
                    xCAT.Gravado = (xCAT.Total - xCAT.Exento)

                End With ' MTRABAJADOR

            Catch Ex As Exception

                MessageBox.Show("p_41_PremioAsistencia : " & Ex.Message)

            End Try

        End Function
#End Region


    End Class



End Namespace
