' Computes single payroll concepts for one worker and one period. Each method reads the concept's
' captured inputs (Capturado, Cap1, Cap2, Cap3) from the concepts collection and writes back its
' Total, Exento and Gravado. Many methods also add their Total to the shared PGR1 accumulator, or
' an exempt part to EX10 and EXEN, using += so that calling a method twice counts it twice. Exempt
' caps come from gPARAMS02, with UMA_Diario or SalarioMinimoDf chosen per concept, and the 10C
' method reads the exempt parts already set on concepts 10, 17 and 18, so those must be computed
' before it. Each method catches its own errors and shows them in a message box rather than
' rethrowing.
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits double-paid days into total, exempt and taxable parts, and carries a running exempt
    ''' total across calls. Slot 0 is the total, slot 1 the exempt part, slot 2 the taxable part and
    ''' slot 3 the exempt amount accumulated so far, AcumEx included. If Dias is zero or negative,
    ''' all slots come back as zero. On an exception the message box is shown and the function ends
    ''' without a Return, so the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Try
            Dim TRABAJADORc = mTRABAJADOR
            Dim PEPE___PERIODO = mPERIODO


            If (Dias > 0) Then

                Dim SueldoTope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Exento As Double = SueldoTope * 5 * nExentos


                ' Example: SueldoDiario 300 and Dias 2 give a total of 1200.
                Resultado(0) = TRABAJADORc.SueldoDiario * 2 * Dias

                ' At or below the minimum wage the whole amount is exempt and slot 2 stays zero.
                ' The shared-cap check below can still trim the exempt part when the total is
                ' larger than Exento.
                If TRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                Else
                    ' Half the pay is exempt up to Exento. With SueldoTope 100 and nExentos 1,
                    ' Exento is 500. Half of 1200 is 600, which is above 500, so 500 is exempt,
                    ' 700 is taxable and slot 3 is 500.
                    If Resultado(0) / 2 <= Exento Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = Exento
                        Resultado(2) = Resultado(0) - Exento
                        Resultado(3) = Exento
                    End If
                End If

                ' Applies the cap to the amount already exempted in earlier calls. With AcumEx 200
                ' in the example, 200 + 500 > 500, so only 300 is exempt, 900 is taxable and slot
                ' 3 stays at the cap of 500. The exempt part is floored at zero once AcumEx alone
                ' reaches the cap.
                If AcumEx + Resultado(3) > Exento Then
                    Resultado(1) = Exento - AcumEx
                    If Resultado(1) < 0 Then Resultado(1) = 0
                    Resultado(2) = Resultado(0) - Resultado(1)
                    Resultado(3) = Exento
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If

            End If

            Return Resultado

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same split as SUB_DESCANSO_, with one difference: the nExentos passed in is
    ''' replaced by the number of days rounded up. Because nExentos is ByVal, the caller's value
    ''' does not change.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Try
            Dim TRABAJADORc = mTRABAJADOR
            Dim PEPE___PERIODO = mPERIODO


            If (Dias > 0) Then

                Dim SueldoTope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole days. A value of 2.5 gives 3 and 2 stays 2, so the cap
                ' becomes SueldoTope * 5 * 3 for 2.5 days.
                nExentos = IIf((Dias - Decimal.Truncate(Dias) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Dim Exento As Double = SueldoTope * 5 * nExentos


                Resultado(0) = TRABAJADORc.SueldoDiario * 2 * Dias

                If TRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                Else
                    If Resultado(0) / 2 <= Exento Then
                        Resultado(1) = Resultado(0) / 2
                        Resultado(2) = Resultado(0) / 2
                        Resultado(3) = Resultado(0) / 2
                    Else
                        Resultado(1) = Exento
                        Resultado(2) = Resultado(0) - Exento
                        Resultado(3) = Exento
                    End If
                End If

                If AcumEx + Resultado(3) > Exento Then
                    Resultado(1) = Exento - AcumEx
                    If Resultado(1) < 0 Then Resultado(1) = 0
                    Resultado(2) = Resultado(0) - Resultado(1)
                    Resultado(3) = Exento
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If

            End If

            Return Resultado

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the captured amount when there is one, otherwise keeps the Total already on the
    ''' concept. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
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
    ''' Prices captured hours at twice an hourly rate of SueldoDiario / 7. With SueldoDiario 700 and
    ''' Cap1 3, the Total is 3 * 100 * 2 = 600. When 10C is not captured, its values are left as
    ''' they are.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
            End With
            With mCONCEPTOS
                Dim mTRABAJADOR0 As CLS_TRABAJADORc
                With mTRABAJADOR
                    mTRABAJADOR0 = mTRABAJADOR
                End With

                If (.Item("10C").Capturado) Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR0.SueldoDiario / 7) * 2

                    ' Resets both parts so that a zero Total ends with Exento and Gravado at zero.
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim SueldoTope As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double = SueldoTope * 5
                    If (.Item("10C").Total <> 0) Then
                        Dim ExentoPrevio As Double

                        ' A worker at or below SueldoTope gets the whole amount exempt. This
                        ' branch skips the shared cap that follows.
                        If (mTRABAJADOR0.SueldoDiario <= SueldoTope) Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If (.Item("10C").Total / 2 <= Exento) Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Exento
                                .Item("10C").Gravado = .Item("10C").Total - Exento
                            End If
                            ' Concepts 10, 17 and 18 share the same cap with this one, so their
                            ' Exento values must already be set. With Exento 500, a 10C exempt
                            ' part of 300 and 350 already used, the total is 650 > 500, so 10C
                            ' keeps only 150 exempt and the rest becomes taxable.
                            ExentoPrevio = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If ExentoPrevio + .Item("10C").Exento > Exento Then
                                .Item("10C").Exento = Math.Max(0, Exento - ExentoPrevio)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' Adds to the running exempt accumulators, not the Total, and adds nothing
                        ' to PGR1.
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
    ''' Uses the captured Cap1 as Total, or keeps the existing Total when nothing is captured. The
    ''' whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only workers in the listed companies get any result beyond the zeroed Total. For them, a
    ''' nonzero captured Cap1 is used directly. A captured Cap1 of zero with Cap3 = 1, or no capture
    ''' at all, triggers the automatic calculation. Any other captured zero leaves the result at
    ''' zero.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim TRABAJADORc As CLS_TRABAJADORc
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

                With mTRABAJADOR
                    TRABAJADORc = mTRABAJADOR
                End With
                With mCONCEPTOS
                    CONCEPTOS = mCONCEPTOS
                End With

                Dim SueldoTope As Double = IIf(CONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DIAS As Int32 = .Dias
                Dim DiasEfectivos, PctCompEjecutiva, exe13, Comp13 As Double
                Dim EjecutivoConfig As String
                Dim Diasx As Double

                Dim ConfigD13 As String
                Dim RetAjuste As Double

                Dim OmiteCalc As Boolean

                Comp13 = 0
                ' Clears the Total first so that any early exit, and any company not in the list,
                ' ends with zero.
                mCONCEPTOS.Item("13").Total = Comp13

                'RESERVADO PARA COMPAÑIAS QUE REQUIEREN APLICAR PRIMERO EL CALCULO GENERAL Y DESPUES EL ESP
                If TRABAJADORc.ClaveCompania.Trim = "001" Or
                    TRABAJADORc.ClaveCompania.Trim = "002" Or
                    TRABAJADORc.ClaveCompania.Trim = "003" Or
                    TRABAJADORc.ClaveCompania.Trim = "004" Or
                    TRABAJADORc.ClaveCompania.Trim = "005" Then

                    ' OmiteCalc is set, despite its name, when the automatic calculation should
                    ' run.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Comp13 = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                OmiteCalc = True
                            Else
                                Comp13 = 0
                                mCONCEPTOS.Item("13").Total = Comp13
                            End If
                        End If
                    Else
                        OmiteCalc = True
                    End If

                    If OmiteCalc Then
                        ' Apostrophes in the worker key are doubled so the DataTable.Select filter
                        ' string stays valid.
                        Dim RegExtraTrab() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(TRABAJADORc.Clave.Trim, "'", "''") & "'")

                        Dim TrabEjecutivo As Boolean = False
                        ' A missing row or a DBNull flag both mean the worker is not executive, so
                        ' the calculation is skipped and Comp13 keeps its earlier value.
                        If RegExtraTrab.Length > 0 Then TrabEjecutivo = IIf(Not IsDBNull(RegExtraTrab(0).Item("COMP_EJECUTIVA")), RegExtraTrab(0).Item("COMP_EJECUTIVA"), False)

                        If TrabEjecutivo Then

                            ' Each list, wrapped in commas with its spaces dropped, must hold
                            ' the key as a whole entry; an empty key never matches. Exit
                            ' Function leaves Total at the zero set above and skips the
                            ' Exento/Gravado assignment at the end.
                            If TRABAJADORc.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADORc.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If TRABAJADORc.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADORc.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasEfectivos = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total
                            Diasx = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPEND").Total
                            RetAjuste = CONCEPTOS.Item("DAUS").Total

                            DiasEfectivos = CONCEPTOS.Item("DVIG").Total + Diasx - RetAjuste
                            DiasEfectivos = DiasEfectivos + CONCEPTOS.Item("DIASO").Total

                            If DiasEfectivos <= 0 Then DiasEfectivos = 0

                            PctCompEjecutiva = 0.13

                            ' This reduces to SueldoTope * 1.3 * DiasEfectivos, so the cap only
                            ' takes effect when SueldoDiario is more than 10 * SueldoTope. With
                            ' SueldoTope 100 and 15 days, the cap is 1950. A SueldoDiario of 500
                            ' gives 975, which is kept, while 1200 gives 2340, which is cut to
                            ' 1950.
                            exe13 = SueldoTope * 10 * 30 * 0.13 / 30 * DiasEfectivos
                            Comp13 = TRABAJADORc.SueldoDiario * 0.13 * DiasEfectivos

                            If Comp13 > exe13 Then Comp13 = exe13

                            ' The computed value is also stored in Cap2, alongside the Total.
                            mCONCEPTOS.Item("13").Cap2 = Comp13
                            mCONCEPTOS.Item("13").Total = Comp13


                        End If

                    End If

                    ' The whole compensation is taxable. Comp13 holds either the captured amount,
                    ' the computed amount or zero.
                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = Comp13

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as Total, or keeps the existing Total when nothing is captured. The
    ''' whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses any nonzero Cap1 as Total, whether or not the concept is marked captured. Otherwise the
    ''' existing Total is kept. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at twice SueldoDiario, then adds the Cap2 amount. With Cap1 1.5, SueldoDiario
    ''' 400 and Cap2 100, the Total is 1200 + 100 = 1300.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1) * (mTRABAJADOR.SueldoDiario * 2)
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
    ''' A captured concept uses Cap1 days times SueldoDiario or, when Cap1 is zero, the Cap2 amount.
    ''' An uncaptured concept keeps its existing Total. The whole amount is exempt and is not added
    ''' to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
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

    ''' <summary>
    ''' A captured Cap1 replaces the Total and Cap2 is then added on top. Without a capture, Cap2 is
    ''' added to whatever Total was already there. The whole amount is taxable and goes to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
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

    ''' <summary>
    ''' Follows the same rule as 16A: a captured Cap1 replaces the Total, Cap2 is always added, the
    ''' whole amount is taxable and it is added to PGR1.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With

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
    ''' Follows the same rule as 16A: a captured Cap1 replaces the Total, Cap2 is always added, the
    ''' whole amount is taxable and it is added to PGR1.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With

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
    ''' The Total is Cap1 days at double pay plus the Cap2 amount. Half of it is exempt, capped at 5
    ''' * SueldoTope for fewer than 2 days and 10 * SueldoTope otherwise. With SueldoTope 100 and
    ''' SueldoDiario 300, one day gives 600 with 300 exempt, and three days give 1800 with 900
    ''' exempt under the 1000 cap.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

            End With
            With mCONCEPTOS

            End With
            With mPERIODO
                Dim SueldoTope As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                mCONCEPTOS.Item("17").Exento = 0
                If mCONCEPTOS.Item("17").Cap1 < 2 Then
                    If mCONCEPTOS.Item("17").Total / 2 > SueldoTope * 5 Then
                        mCONCEPTOS.Item("17").Exento = SueldoTope * 5
                    Else
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                    End If
                Else
                    If mCONCEPTOS.Item("17").Total / 2 > SueldoTope * 10 Then
                        mCONCEPTOS.Item("17").Exento = SueldoTope * 10
                    Else
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                    End If
                End If
                ' EX17 is assigned, not accumulated, so it holds only this concept's exempt part.
                ' The 10C calculation later reads that part as 17's Exento.
                mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento
                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same double-pay and half-exempt rule as concept 17, with caps of 5 or 10 times
    ''' SueldoTope depending on whether Cap1 is below 2, and stores the exempt part in EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

            End With
            With mCONCEPTOS

            End With
            With mPERIODO
                Dim SueldoTope As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("18").Cap2
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("18").Total
                mCONCEPTOS.Item("18").Exento = 0
                If mCONCEPTOS.Item("18").Cap1 < 2 Then
                    If mCONCEPTOS.Item("18").Total / 2 > SueldoTope * 5 Then
                        mCONCEPTOS.Item("18").Exento = SueldoTope * 5
                    Else
                        mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                    End If
                Else
                    If mCONCEPTOS.Item("18").Total / 2 > SueldoTope * 10 Then
                        mCONCEPTOS.Item("18").Exento = SueldoTope * 10
                    Else
                        mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                    End If
                End If
                mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap2 is used as the day count directly. Otherwise Cap1 is used, but only after the
    ''' exclusion lists and the rest-day check. If both are zero and the concept is not captured,
    ''' nothing changes.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim PEPE___PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim TopeExento As Double
            Dim DiasDomingo As Double

            TRABAJADORc = mTRABAJADOR
            PEPE___PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then

                        'Para conceptos con Monto, cap2 = Monto

                        CONCEPTOS.Item("19").Total = .Item("19").Cap2 * TRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical

                        ' The exempt part is capped at one TopeExento per counted day. If
                        ' PrimaDominical were 0.25, a SueldoDiario of 1000 over 2 days would give
                        ' 500 against a cap of 200, so 200 is exempt and 300 taxable.
                        TopeExento = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If CONCEPTOS.Item("19").Total > TopeExento * .Item("19").Cap2 Then
                            CONCEPTOS.Item("EX19").Total = TopeExento * .Item("19").Cap2
                            CONCEPTOS.Item("19").Exento = TopeExento * .Item("19").Cap2
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        Else
                            CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' The raw parameter string is searched for ",key,", so an entry matches
                        ' only when commas sit on both sides of it in the stored list. Any nonzero
                        ' position from InStr counts as a match.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADORc.TipoTrabajador.Trim & ",") Then
                            ' Clearing Capturado and exiting leaves Total, Exento, Gravado and
                            ' EX19 with whatever values they already had.
                            CONCEPTOS.Item("19").Capturado = False : Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADORc.ClaveDepartamento.Trim & ",") Then
                            CONCEPTOS.Item("19").Capturado = False : Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADORc.ClavePuesto.Trim & ",") Then
                            CONCEPTOS.Item("19").Capturado = False : Exit Function
                        End If

                        ' Workers whose first or second rest day is Sunday receive no Sunday
                        ' premium through the day-count path.
                        If TRABAJADORc.Descanso1.Trim = "DOMINGO" Or TRABAJADORc.Descanso2.Trim = "DOMINGO" Then
                            CONCEPTOS.Item("19").Capturado = False : Exit Function
                        End If

                        'Para conceptos con días, cap1 = Dias   (cap2 = Monto, validado previamente)
                        CONCEPTOS.Item("19").Total = .Item("19").Cap1 * TRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical

                        TopeExento = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' This applies the same per-day cap as the Cap2 path, counted over Cap1
                        ' days.
                        If CONCEPTOS.Item("19").Total > TopeExento * .Item("19").Cap1 Then
                            CONCEPTOS.Item("EX19").Total = TopeExento * .Item("19").Cap1
                            CONCEPTOS.Item("19").Exento = TopeExento * .Item("19").Cap1
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        Else
                            CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        End If

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
