' Payroll concept calculations for a partial class that implements I_FORMULARIO. Each public
' function receives the worker, the period and the concept collection, and some also receive
' annual accumulations, balances and overtime. Each writes Total, Exento and Gravado into entries
' of mCONCEPTOS keyed by code strings. When a concept is captured, the captured value wins,
' usually the first nonzero of Cap1, Cap2 and Cap3; otherwise the amount is derived from worker
' keys, other concepts or balances. Several functions read totals that other concepts fill ("40B",
' "DAUS", "DIASO", "54", "71", "44", "28") and add into shared accumulators ("PGR1", "PSGR",
' "EX44"), so the order of calls matters. Any exception is caught inside the function and shown in
' a message box prefixed with the function name, and the run then continues.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DRATEREL_514

    Implements I_FORMULARIO

#Region "Conceptos"

    ''' <summary>
    ''' Total comes from the captured values, preferring Cap2 when it is nonzero and falling back to
    ''' Cap1. When 41A is not captured, Total keeps whatever it held before, and the fixed bonuses
    ''' below are added on top of it. The result is then fully taxable and also added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                With mTRABAJADOR
                    ' The bonus applies only to company "012" on a month-end period. Mid returns
                    ' an empty string when the trimmed position key has fewer than 5 characters,
                    ' so no group matches and no bonus is added.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                        ' The three groups test characters 5 to 7 of the position key, and no code
                        ' appears in two groups, so at most one bonus applies. For example, a key
                        ' "ABCD610X" gives "610", which adds 150.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" _
                            Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                End With

                ' This copy runs after the bonuses, so 53E carries the bonus-inclusive amount.
                .Item("53E").Total = .Item("41A").Total ' Calculo Cerrado de Gravado para Nomina de Comisionistas para DC3

                ' PGR1 is added to rather than assigned, so running this method twice in one run
                ' counts 41A twice.
                .Item("PGR1").Total += .Item("41A").Total

                ' With Exento forced to zero, the whole total is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total comes from Cap1 when 41B is captured. Otherwise, only for company "005" with branch
    ''' "005", it copies the captured Cap1 of 40B rather than 40B's Total. Any other worker keeps
    ''' the prior Total. The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured value is a count of days, not an amount. For example, Cap1 = 2 with SueldoDiario
    ''' = 300 gives 600, which is written to both 41C and 40B. Only 41C is added to PGR1; 40B
    ''' receives the same amount but is not accumulated here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim aux As Double
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    With mTRABAJADOR
                        ' Every condition must hold: company "002", CategoriaFactor "S", worker
                        ' type SNA or SPA, and department 304 or 1022. Any other worker leaves 41C
                        ' and 40B as they were.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' The premium starts at one daily wage and drops to zero unless DAUS
                            ' equals DIASO and DIASR is zero. For example, DAUS 1 with DIASO 1
                            ' gives aux 0, so the wage is kept if DIASR is 0.
                            aux = (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                            If aux <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then mCONCEPTOS.Item("41C").Total = 0
                            ' 40B is overwritten even when the premium was zeroed, so it never
                            ' keeps an earlier value for eligible workers.
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 41D is captured, Cap1 is the total; otherwise the prior Total stands. The amount is
    ''' fully taxable and added to PGR1. p_41E below follows the same pattern for 41E.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" drops the DVAC days from both the cap and the day count. It also wipes
    ''' concept 42 entirely unless the concept is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Try

            With mPERIODO

                With mTRABAJADOR

                    With mANUALES

                        With mCONCEPTOS
                            ' SM is picked by the string flag AplicaUma = "SI", while gravado is
                            ' picked by the Exento_UMA flag. IIf evaluates both parameters and
                            ' returns Object, which is converted to Double here.
                            Dim SM As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim gravado As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim dia_aguinaldo_en_base As Double = 0
                            dia_aguinaldo_en_base = .Item("DVAC").Total
                            If MOD_CALCULO = "F" Then
                                dia_aguinaldo_en_base = 0
                            End If

                            Dim base_fa As Double = 0
                            ' The cap works as a monthly amount turned into a daily rate. For
                            ' example, SM = 100 gives 100*30*10*0.13 = 3900, which is 130 per day;
                            ' over 15 counted days, base_fa is 1950.
                            base_fa = SM * 30 * 10 * 0.13
                            base_fa = (base_fa / 30) * ((.Item("DNOM").Total) + dia_aguinaldo_en_base + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                            Dim exc_fa As Double = 0
                            ' The exempt allowance is gravado*390 less the exempt amount already
                            ' accumulated for the month in EX42, floored at zero. For example,
                            ' 3900 - 3000 gives 900, while 3900 - 4200 gives 0.
                            exc_fa = gravado * 30 * 10 * 0.13
                            exc_fa = exc_fa - mANUALES.Item("EX42").AcumuladoMensual
                            exc_fa = IIf(exc_fa <= 0, 0, exc_fa)

                            Dim dias As Integer = mPERIODO.Dias

                            Dim faporcentaje As Double = 0.13
                            Dim PER_FA As Double = 0
                            Dim DIAS_LAB As Double = 0
                            Dim DIAS_FA As Double = 0

                            ' On a captured amount, the whole value becomes exempt, and the
                            ' base_fa and exc_fa caps are not applied.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    PER_FA = mCONCEPTOS.Item("42").Total
                                Else
                                    PER_FA = 0
                                    mCONCEPTOS.Item("42").Total = PER_FA
                                End If
                                ' Clearing the Cap values and Capturado makes later runs treat 42
                                ' as not captured.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    PER_FA = 0
                                    mCONCEPTOS.Item("42").Cap1 = PER_FA
                                    mCONCEPTOS.Item("42").Cap2 = PER_FA
                                    mCONCEPTOS.Item("42").Cap3 = PER_FA
                                    mCONCEPTOS.Item("42").Total = PER_FA
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                .Item("42").Exento = PER_FA
                            Else
                                ' Each key is wrapped in commas before searching, so ",30," cannot
                                ' match inside ",304,". The parameter list therefore needs leading
                                ' and trailing commas for its first and last entries to match. A
                                ' listed department or position exits at once, leaving 42
                                ' untouched and skipping PSGR, the type 6 reset and the company
                                ' 001 adjustment.
                                Dim resp As Integer = InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",")
                                If resp = 0 Then
                                    Dim resp2 As Integer = InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",")
                                    If resp2 = 0 Then
                                        DIAS_FA = .Item("DVIG").Total + dia_aguinaldo_en_base + .Item("SEPD").Total + .Item("DPEND").Total

                                        ' The counted days are DVIG + DVAC (when not "F") + DIASC
                                        ' + DPEND + SEPD, minus the net absences DAUS - DIASO. For
                                        ' example, DVIG 15 with DAUS 2 and DIASO 1 and the rest
                                        ' zero gives 14 days; a negative result is floored at 0.
                                        DIAS_LAB = dia_aguinaldo_en_base + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                        Dim DIAS_FALTAS As Double = .Item("DAUS").Total - .Item("DIASO").Total

                                        DIAS_FA = .Item("DVIG").Total + DIAS_LAB - DIAS_FALTAS
                                        If DIAS_FA <= 0 Then DIAS_FA = 0.0

                                        ' A worker type starting with "S" uses FondoAhorroSp, and
                                        ' any other uses FondoAhorroCp.
                                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                            faporcentaje = gPARAMS02.FondoAhorroSp
                                        Else
                                            faporcentaje = gPARAMS02.FondoAhorroCp
                                        End If
                                        ' For example, 300 * 14 * 0.13 gives 546. Cap1 keeps the
                                        ' day count, not the amount.
                                        PER_FA = (mTRABAJADOR.SueldoDiario * DIAS_FA) * faporcentaje
                                        .Item("42").Cap1 = DIAS_FA

                                        .Item("42").Total = PER_FA
                                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                            PER_FA = 0
                                            mCONCEPTOS.Item("42").Cap1 = PER_FA
                                            mCONCEPTOS.Item("42").Cap2 = PER_FA
                                            mCONCEPTOS.Item("42").Cap3 = PER_FA
                                            mCONCEPTOS.Item("42").Total = PER_FA
                                            mCONCEPTOS.Item("42").Capturado = False
                                        End If
                                        ' The Total set above is uncapped, but the assignment
                                        ' after this block replaces it with the capped PER_FA. For
                                        ' example, with SM 100 and 14 days, base_fa is 1820, so
                                        ' 546 is not capped.
                                        If PER_FA > base_fa Then PER_FA = base_fa
                                        ' Exento is the smaller of the capped amount and the
                                        ' remaining exempt allowance.
                                        If PER_FA > exc_fa Then
                                            .Item("42").Exento = exc_fa
                                        Else
                                            .Item("42").Exento = PER_FA
                                        End If
                                    Else
                                        Exit Function
                                    End If
                                Else
                                    Exit Function
                                End If
                            End If

                            ' EX42 mirrors the exempt part, and PSGR receives only the taxable
                            ' remainder.
                            .Item("42").Total = PER_FA
                            .Item("EX42").Total = .Item("42").Exento

                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total


                            'EXENTO PARA INVERSA 24/07/2015
                            If mPERIODO.TipoNomina = 6 Then
                                ' For payroll type 6, all 42 and EX42 values are zeroed. This
                                ' happens after the PSGR addition above.
                                .Item("42").Total = 0.0
                                .Item("EX42").Total = 0.0
                                .Item("42").Exento = 0.0
                                .Item("42").Gravado = 0.0
                            End If
                            'EXENTO PARA INVERSA 24/07/2015

                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                                ' Doubling single quotes keeps the worker key valid inside the
                                ' DataTable.Select filter. Only the first matching row is read,
                                ' and a DBNull COMP_EJECUTIVA counts as False.
                                Dim dtrow() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim es_ejecutiva As Boolean = False
                                If dtrow.Length > 0 Then es_ejecutiva = IIf(Not IsDBNull(dtrow(0).Item("COMP_EJECUTIVA")), dtrow(0).Item("COMP_EJECUTIVA"), False)
                                If es_ejecutiva Then
                                    'Si el trabajador tiene comprs. ejecutivas en su estructura de percepciones, no debe considerarse el F.A. dentro de ellas.
                                    If .Item("13").Total > 0 Then
                                        ' The savings amount is taken out of 13, which is then
                                        ' left fully taxable. After a type 6 reset, 42's Total is
                                        ' zero, so nothing is subtracted.
                                        .Item("13").Total -= .Item("42").Total
                                        .Item("13").Exento = 0.0
                                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero;
    ''' otherwise the prior Total stands. Exento and Gravado are always zero, and no accumulator is
    ''' touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes 43's Total, so whichever of the two runs
    ''' later sets the final amount. Only this method adds 43 to PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The captured path sets only Total and leaves Exento, Gravado and EX44 as they were.
    ''' Uncaptured, the amount is the balance of "54", fully exempt and added to EX44. If that
    ''' balance is absent, Total is unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0
                            End If
                        Else
                            If mSALDOS.Item("54") IsNot Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                                .Exento = .Total
                                .Gravado = 0.0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This method mirrors p_44 using balance "54A". Both methods add into the same EX44, so EX44
    ''' ends up holding their sum.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0
                            End If
                        Else
                            If mSALDOS.Item("54A") IsNot Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                                .Exento = .Total
                                .Gravado = 0.0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Division binds before subtraction, so the result is the annual accumulation of 54 minus half
    ''' of 71. For example, 10000 - 2000/2 gives 9000. Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This method uses the same 54 and 71 formula as p_43_LiquidacionFondoAhorroTrabajador, so
    ''' uncaptured 43 and 43A come out equal.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uncaptured, 44Z is the sum of 44, 44A and 28; for example, 5000 + 5000 + 300 gives 10300.
    ''' This must run after those concepts are filled. A captured 44Z with all Cap values zero keeps
    ''' its prior Total because there is no Else branch.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are zeroed on both paths, so a second call sums zeros. EX44 is not
                ' reduced.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
