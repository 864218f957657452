' Computes the per-period amounts of individual payroll concept entries, each held in a
' CLS_COLLECTION_CONCEPTOS keyed by a code string, with one method per code. Each method sets the
' entry's Total from captured values (Cap1, Cap2, Cap3) or derives it from SueldoDiario, day-count
' entries and gPARAMS02 rates, then splits Total into Exento and Gravado. Many methods add to
' shared entries PGR1, PGR2, PGR3 or PSGR with +=, and write exempt amounts into EX-prefixed
' entries. Calling a method twice for the same period therefore adds to those sums twice.
' Day-based methods read entries such as DVIG and DNOM, so those entries must already hold this
' period's values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELBENEX : Implements I_FORMULARIO


    ''' <summary>
    ''' Total comes from Cap1 as days times SueldoDiario when Cap1 is nonzero, otherwise from Cap2
    ''' as a direct amount; for example, Cap1 = 3 with SueldoDiario 500 gives 1500. If both are
    ''' zero, Total keeps whatever value it had before.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("25").Capturado Then

                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    End If
                    ' This sits inside the Capturado block, so an uncaptured entry adds nothing to
                    ' PGR1 and keeps its old Exento and Gravado. A captured entry is fully
                    ' taxable.
                    .Item("PGR1").Total += .Item("25").Total
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

                End If
            End With

        Catch ex As Exception
            ' Any exception is shown to the user and swallowed, so the calculation goes on with
            ' whatever fields were written before the failure. Every method below follows the same
            ' pattern.
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is copied from Cap1 only when the entry is captured, and nothing is added to any PGR
    ''' accumulator.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'SOLO DEDUCE PERO NO INCREMENTA PCM.
        Try

            With mCONCEPTOS
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                ' The split runs whether or not the entry is captured, so an uncaptured 26 becomes
                ' fully exempt on the Total it already held.
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function

    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                End With
                ' Total is reset first, so an uncaptured 27 always ends at zero, unlike 26, which
                ' keeps its previous Total.
                .Item("27").Total = 0
                If .Item("27").Capturado Then .Item("27").Total = .Item("27").Cap1

                ' The whole amount is exempt and no accumulator is touched.
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' There is no Capturado check here: the first nonzero value in the order Cap1,
                ' Cap2, Cap3 wins. If all three are zero, Total keeps its previous value.
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                ' Both Exento and Gravado are zero, so this Total is never split into parts or
                ' added to an accumulator.
                .Item("28").Exento = 0
                .Item("28").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Same priority as in 28: the first nonzero of Cap1, Cap2, Cap3 wins, and all
                ' zeros leave the old Total in place.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                ' The full Total goes to PGR1 and is taxable, even when no cap value was found and
                ' Total is left over from before.
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_29A_DIF_DE_SALARIO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Only Cap1 is read, and only when the entry is captured.
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                ' Unlike 25, the add to PGR1 is outside the Capturado check, so an uncaptured
                ' entry still adds its existing Total.
                .Item("PGR1").Total += .Item("29A").Total

                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class may replace this rule. A captured Cap2 is a direct amount
    ''' and takes priority over Cap1, which is read as days times SueldoDiario. An uncaptured entry
    ''' always uses Cap1 times SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim disponible_exento As Double

        Try


            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2

                    ElseIf .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ' Both remaining branches yield zero: a captured entry with Cap1 and Cap2 both
                    ' zero gets no amount.
                    ElseIf .Item("30").Cap1 = 0 Then
                        .Item("30").Total = 0
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario


                End If


                ' The annual exempt ceiling is 30 daily units, taken from UMA_Diario when the
                ' Exento_UMA flag is set and from SalarioMinimoDf otherwise; for example,
                ' UMA_Diario 100 gives 3000.
                disponible_exento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The two values are compared in their string forms, so amounts that print
                ' identically count as used up and give zero. Otherwise the annual EX30
                ' accumulated amount is subtracted; for example, 3000 minus 1200 leaves 1800
                ' available.
                If CStr(disponible_exento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    disponible_exento = 0
                Else
                    disponible_exento = disponible_exento - mANUALES("EX30").AcumuladoAnual
                End If

                ' A ceiling already exceeded gives a negative remainder, which is clamped to zero
                ' so Exento never goes below zero.
                disponible_exento = IIf(disponible_exento <= 0, 0, disponible_exento)


                ' With Total 2500 and 1800 available, EX30 and Exento become 1800, Gravado becomes
                ' 700, and PGR2 grows by 700.
                If .Item("30").Total > disponible_exento Then
                    .Item("EX30").Total = disponible_exento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = disponible_exento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else

                    ' When Total fits within the available room, it is fully exempt and the PGR2
                    ' increment is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured entry, the first nonzero of Cap1, Cap2, Cap3 wins, and all zeros give 0. An
    ''' uncaptured entry keeps its existing Total. Inside the nested With blocks, .Item resolves
    ''' against the innermost one, mCONCEPTOS.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim disponible_exento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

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

                        ' The ceiling is 15 daily units and, unlike 30, no annual accumulated
                        ' amount is subtracted, so the full ceiling applies on every call. For
                        ' example, SalarioMinimoDf 200 gives 3000; a Total of 5000 then splits
                        ' into 3000 exempt and 2000 added to PGR3.
                        disponible_exento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("31").Total > disponible_exento Then
                            .Item("EX31").Total = disponible_exento
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = disponible_exento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else

                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap3 is a direct amount; otherwise Total is Cap1 times Cap2, for example 4 times
    ''' 250 gives 1000.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' The full Total is taxable and goes to PGR2, whether or not the entry was
                ' captured this time.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method also works on entry 31A but adds its Total to PGR1, where
    ''' p_31A_COMPENSACION_PTU_ adds to PGR2. Which of the two runs decides which accumulator
    ''' receives the amount.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function

    'Gratificacion por retiro NO EXISTE
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mixing .Item with mCONCEPTOS.Item addresses the same collection. For a captured entry,
        ' Cap1 takes priority over Cap2, and both zero give 0.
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
                ' The full Total is taxable and is added to PGR2.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 is read, and only when captured; the Total is then fully taxable and
                ' added to PGR1.
                If mCONCEPTOS.Item("35").Capturado Then
                    mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1
                End If

                .Item("PGR1").Total += .Item("35").Total

                mCONCEPTOS.Item("35").Exento = 0
                mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim d_base As Double
            Dim porcentaje As Double
            Dim UmaSalMin As Double
            Dim Dias_Pagados As Double
            Dim Dias_Mes As Double
            Dim x_porc_zona As Double = 1.16

            UmaSalMin = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Concepto = mCONCEPTOS.Item("40")
            Dias_Mes = mPERIODO.Dias

            ' The rate depends on the trimmed CategoriaFactor: exactly "C" selects
            ' PremioPuntualidadCp, and any other value selects PremioPuntualidadSp.
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                porcentaje = gPARAMS02.PremioPuntualidadCp
            Else
                porcentaje = gPARAMS02.PremioPuntualidadSp
            End If

            ' A captured entry takes the first nonzero of Cap1, Cap2, Cap3 as a direct amount, and
            ' none of the day rules below apply.
            If Concepto.Capturado Then

                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1

                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2

                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If

            Else
                ' Paid days are the sum of DVIG, DVAC, DIASC, DIASZ and SEPD, capped at the
                ' period's Dias. DPEND is added after the cap, so the result can exceed Dias; for
                ' example, Dias 15 with a sum of 16 gives 15, and DPEND 2 makes it 17. A negative
                ' result is clamped to zero.
                Dias_Pagados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                Dias_Pagados = IIf(Dias_Pagados > Dias_Mes, Dias_Mes, Dias_Pagados)
                Dias_Pagados = Dias_Pagados + mCONCEPTOS("DPEND").Total
                Dias_Pagados = IIf(Dias_Pagados < 0, 0, Dias_Pagados)
                ' The day count is stored in Cap3, so the entry keeps the days it was computed
                ' from.
                Concepto.Cap3 = Dias_Pagados
                ' For example, SueldoDiario 500 times 15 days gives a base of 7500; a rate of 0.1
                ' then gives 750.
                d_base = mTRABAJADOR.SueldoDiario * Dias_Pagados
                Concepto.Total = d_base * porcentaje


                ' Any DIASF or DIASS total above zero cancels the whole premium. Cap3 has already
                ' been written, so it still shows the days.
                If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
                    Concepto.Total = 0
                End If
            End If

            ' Fully taxable, but this method adds nothing to any PGR accumulator.
            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40A_DESPENSA_C_MONTO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                ' Cap1 is used only when captured; the resulting Total is fully taxable and added
                ' to PGR1.
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                .Item("PGR1").Total += .Item("40A").Total

                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same path as 40, but the base uses UmaSalMin instead of SueldoDiario: UMA_Diario
    ''' when AplicaUma is "SI", SalarioMinimoDf otherwise. Absence totals do not zero the result.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim d_base As Double
            Dim UmaSalMin As Double
            Dim Dias_Pagados As Double
            Dim Dias_Mes As Double

            UmaSalMin = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Concepto = mCONCEPTOS.Item("41")
            Dias_Mes = mPERIODO.Dias

            If Concepto.Capturado Then

                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1

                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2

                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                Dias_Pagados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                Dias_Pagados = IIf(Dias_Pagados > Dias_Mes, Dias_Mes, Dias_Pagados)
                Dias_Pagados = Dias_Pagados + mCONCEPTOS("DPEND").Total
                Dias_Pagados = IIf(Dias_Pagados < 0, 0, Dias_Pagados)
                ' For example, UmaSalMin 100 times 15 days gives 1500, which is then multiplied by
                ' the rate for the worker's category.
                d_base = UmaSalMin * Dias_Pagados
                Concepto.Cap3 = Dias_Pagados

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    Concepto.Total = d_base * gPARAMS02.PremioAsistenciaCp
                Else
                    Concepto.Total = d_base * gPARAMS02.PremioAsistenciaSp
                End If
            End If

            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento


        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        'Validado por Conta el 23/03/2016
        Dim d_Base As Double
        Dim d_Exento As Double
        Dim d_exento_FA As Double
        Dim UmaSalMin As Double
        Dim disponible_exento As Double
        Dim DVAC_PROMEDIO As Double = 0
        Dim DIASF_PROMEDIO As Double = 0

        Try
            With mCONCEPTOS


                ' Two separate switches apply: the AplicaUma text picks the unit for the
                ' per-period limit, and the Exento_UMA flag picks the unit for the exempt room.
                UmaSalMin = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                disponible_exento = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' This is the per-period limit for uncaptured amounts. With a unit of 100, it is
                ' 100 times 30.4166 times 10 times 0.13, which is 3954.158, halved to 1977.079.
                d_exento_FA = UmaSalMin * 30.4166 * 10 * 0.13
                d_exento_FA = d_exento_FA / 2
                ' With a unit of 100, the room is 3900. The EX42 accumulated amount is then
                ' subtracted, and the result is clamped at zero.
                d_Exento = disponible_exento * 30 * 10 * 0.13 'el tope de exento, se incrementa 10 años por niveles
                d_Exento = d_Exento - mANUALES("EX42").AcumuladoMensual 'ACUMULADO_CUOTA_PATRONAL
                d_Exento = IIf(d_Exento <= 0, 0, d_Exento)

                Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc : TRABAJADOR = mTRABAJADOR
                Dim lista_de_conceptos As CLS_COLLECTION_CONCEPTOS : lista_de_conceptos = mCONCEPTOS
                Dim lista_de_conceptos_manuales As CLS_COLLECTION_CONCEPTOS : lista_de_conceptos_manuales = mANUALES


                Dim Dias_Mes As Integer = PERIODO.Dias
                Dim d_Total As Double
                Dim porcentaje_incremento As Double


                ' For a captured entry, Cap1 is the direct amount; a zero Cap1 gives a zero Total.
                If lista_de_conceptos.Item("42").Capturado Then
                    If lista_de_conceptos.Item("42").Cap1 <> 0 Then
                        lista_de_conceptos.Item("42").Total = lista_de_conceptos.Item("42").Cap1
                        d_Total = lista_de_conceptos.Item("42").Total

                    Else
                        d_Total = 0
                        lista_de_conceptos.Item("42").Total = d_Total

                    End If

                    'proceso_de_deduccion

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        ' When MOD_CALCULO is "F" and IsFiniquito is 0, the entry is zeroed and
                        ' Capturado is cleared. A later pass therefore treats it as uncaptured and
                        ' recomputes it from days.
                        d_Total = 0
                        mCONCEPTOS.Item("42").Cap1 = d_Total
                        mCONCEPTOS.Item("42").Cap2 = d_Total
                        mCONCEPTOS.Item("42").Cap3 = d_Total
                        mCONCEPTOS.Item("42").Total = d_Total
                        mCONCEPTOS.Item("42").Capturado = 0
                    End If

                    ' The exempt part is the smaller of the amount and the remaining room. The
                    ' per-period limit d_exento_FA is not applied on this captured path.
                    If d_Total > d_Exento Then
                        lista_de_conceptos.Item("42").Exento = d_Exento
                    Else
                        lista_de_conceptos.Item("42").Exento = d_Total

                    End If
                Else

                    'nomina_a_pagar
                    d_Base = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                    ' The day base becomes DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus
                    ' DAUS. For example, 15 plus 2 minus 1 gives 16. A result at or below zero
                    ' becomes 0.
                    DVAC_PROMEDIO = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                    DIASF_PROMEDIO = mCONCEPTOS("DAUS").Total

                    d_Base = mCONCEPTOS("DNOM").Total + DVAC_PROMEDIO - DIASF_PROMEDIO

                    If d_Base <= 0 Then
                        d_Base = 0
                    End If
                    ' Only the first character of the trimmed TipoTrabajador is checked.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        porcentaje_incremento = gPARAMS02.FondoAhorroSp 'SINDICATO
                    Else
                        porcentaje_incremento = gPARAMS02.FondoAhorroCp
                    End If

                    ' The amount is SueldoDiario times the day base, plus entry 14's Total, times
                    ' the rate. For example, 500 times 16 is 8000, plus 1000 gives 9000, and at
                    ' 0.13 that is 1170.
                    d_Total = ((TRABAJADOR.SueldoDiario * d_Base) + lista_de_conceptos.Item("14").Total) * porcentaje_incremento


                    ' Cap1 keeps the day base used, not an amount.
                    lista_de_conceptos.Item("42").Cap1 = d_Base
                    lista_de_conceptos.Item("42").Total = d_Total

                    'proceso_de_deduccion
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        d_Total = 0
                        mCONCEPTOS.Item("42").Cap1 = d_Total
                        mCONCEPTOS.Item("42").Cap2 = d_Total
                        mCONCEPTOS.Item("42").Cap3 = d_Total
                        mCONCEPTOS.Item("42").Total = d_Total
                        mCONCEPTOS.Item("42").Capturado = 0
                    End If

                    If d_Total > d_exento_FA Then
                        d_Total = d_exento_FA
                    End If
                    If d_Total > d_Exento Then
                        lista_de_conceptos.Item("42").Exento = d_Exento
                    Else
                        lista_de_conceptos.Item("42").Exento = d_Total
                    End If

                End If
                ' On the captured path, this rewrites Total with d_Total, which is Cap1 or the
                ' zero set by the finiquito rule.
                lista_de_conceptos.Item("42").Total = d_Total

                ' EX42 mirrors Exento, and PSGR grows by the non-exempt remainder. For example, a
                ' Total of 1977.079 with 1500 exempt adds 477.079.
                lista_de_conceptos.Item("EX42").Total = lista_de_conceptos.Item("42").Exento
                lista_de_conceptos.Item("PSGR").Total += (lista_de_conceptos.Item("42").Total - lista_de_conceptos.Item("EX42").Total)


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("42A")
                    ' A captured entry takes the first nonzero of Cap1, Cap2, Cap3, and all zeros
                    ' give 0. An uncaptured entry keeps its old Total.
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

                    ' Exento and Gravado are both zero and no accumulator is touched, so this
                    ' Total stands on its own, as in 28.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

End Class
