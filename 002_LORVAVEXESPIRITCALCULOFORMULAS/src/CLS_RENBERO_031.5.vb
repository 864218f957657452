' Computes payroll concepts for one worker and period, with each function reading and writing
' entries of a concept collection looked up by string code. Most functions set a concept's Total
' from captured amounts (Cap1, Cap2, Cap3) when Capturado is set, or else from a formula over
' worker data, period dates, day-count concepts such as DNOM, DVIG and DAUS, and the global
' parameters in gPARAMS02, and then split Total into Exento and Gravado. Many add into the running
' accumulators PGR1 or PGR2 with +=, so a function run twice in one calculation adds its amount
' twice. Bonus and profit-sharing payments cap their exempt share at a number of days of UMA or
' minimum wage. Any exception is caught and shown in a message box, and the function returns with
' whatever values were written before the failure.
Imports System.Data
Imports LORVAVEX.ESPIRIT

Imports LORVAVEX.DATOS.AccessoDatos

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "Formulas "

    ''' <summary>
    ''' A captured Cap1 becomes Total; otherwise Total is left as it was, because it is not zeroed
    ''' first, and that existing value is what gets added to PGR1. The whole amount is taxable:
    ''' Exento is 0 and Gravado equals Total.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                '----------------------------------------------------------------------'
                .Item("27B").Exento = 0.0R
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes Total first, so an uncaptured concept adds nothing to PGR1 and carries no value over
    ''' from an earlier run; a captured Cap1 then replaces it. All of Total is taxable.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                .Item("27D").Total = 0.0R
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                '----------------------------------------------------------------------'
                .Item("27D").Exento = 0.0R
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 27E follows the 27D steps: it is zeroed, replaced by Cap1 when captured, added whole
    ''' to PGR1 and left fully taxable.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                .Item("27E").Total = 0.0R
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                '----------------------------------------------------------------------'
                .Item("27E").Exento = 0.0R
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same zero-then-capture steps for concept 28; a captured Cap1 of 0 still yields Total 0 and
    ''' adds nothing.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                .Item("28").Total = 0.0R
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                '----------------------------------------------------------------------'
                .Item("28").Exento = 0.0R
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 29, the same concept that p_29_OTRAS_PERCEPCIONES_ writes; if both run in one
    ''' calculation, PGR1 receives concept 29 twice.
    ''' </summary>
    Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                .Item("29").Total = 0.0R
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                '----------------------------------------------------------------------'
                .Item("29").Exento = 0.0R
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29B uses the same steps; Cap1 is taken as is, with no cap or proration.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                .Item("29B").Total = 0.0R
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                '----------------------------------------------------------------------'
                .Item("29B").Exento = 0.0R
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; when all three
    ''' are zero, Total keeps its previous value, which is still added to PGR1. For example, Cap1 =
    ''' 0 and Cap2 = 500 give a Total of 500, none of it exempt.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0.0R Then : .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0.0R Then : .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0.0R Then : .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                '----------------------------------------------------------------------"
                .Item("29").Exento = 0.0R  ' No tiene exento 2009-08-28
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the year-end bonus and splits it against an annual exempt cap, reduced by the EX30
    ''' amount already accumulated in mANUALES. It is Overridable, so a derived class can replace
    ''' it.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0.0R Then
                    ' With Cap1 nonzero, Cap1 is a day count multiplied by the daily salary: 15
                    ' days at a SueldoDiario of 400 gives 6000. Cap2, by contrast, is taken as a
                    ' ready amount.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0R Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0R
                End If
            Else
                ' When the concept is not captured, Cap1 is still read as days, so a zero Cap1
                ' yields a bonus of 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt cap is 30 days of UMA_Diario when the concept's Exento_UMA flag is set,
            ' and 30 days of SalarioMinimoDf otherwise.
            Dim lEXCENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0R, gPARAMS02.SalarioMinimoDf * 30.0R)
            ' The comparison uses the string forms of the two Doubles. When they print the same,
            ' the remaining exemption is 0; otherwise the annual amount already exempted is
            ' subtracted, so a cap of 3000 with 1000 already exempt leaves 2000.
            If CStr(lEXCENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                lEXCENTO = 0.0R
            Else
                lEXCENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An annual accumulation above the cap would leave a negative remainder; it is floored
            ' at 0, which makes the whole payment taxable.
            lEXCENTO = IIf(lEXCENTO <= 0.0R, 0, lEXCENTO)

            With mCONCEPTOS
                ' Continuing the example, a Total of 6000 against 2000 remaining gives EX30 and
                ' Exento 2000, PGR2 grows by 4000 and Gravado is 4000. A Total at or below the
                ' remainder is fully exempt, and PGR2 grows by 0.
                If .Item("30").Total > lEXCENTO Then
                    .Item("EX30").Total = lEXCENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = lEXCENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant for the payroll-run bonus: captured amounts are taken as money, and otherwise the
    ''' bonus accrues per day from a table of bonus days by worker type and seniority. Its exempt
    ''' cap is 30 days of UMA or minimum wage without subtracting any annual accumulation, and it
    ''' does not add to PGR2. Inside the innermost With, bare members such as FechaInicial,
    ''' Categoria and IsMesFin belong to mPERIODO.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim lEXCENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim lEXCE_AGUI As Double = lEXCENTO * 30.0R
                        ' Days in the month of the period's start date; only the value 31 matters,
                        ' for the extra day below.
                        Dim lDiasMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        If mCONCEPTOS.Item("30").Capturado Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' When the cap exceeds the amount, the whole amount is exempt; at
                            ' equality the else branch gives the same result, with Exento equal to
                            ' Total and Gravado 0.
                            If lEXCE_AGUI > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0.0R
                            Else
                                mCONCEPTOS.Item("30").Exento = lEXCE_AGUI
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - lEXCE_AGUI
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else

                            Dim lAguinaldo_confianza As Integer = 0
                            ' One extra day is added to the accrual days only when the month has
                            ' 31 days, the period's Categoria starts with Q, the period is the
                            ' month end, the worker type starts with C and the PagoConfianza
                            ' parameter is on. And does not short-circuit, so every part is
                            ' evaluated.
                            If lDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                lAguinaldo_confianza = 1
                            End If
                            ' Completed years plus 1. A hire in June and a period ending the
                            ' following January give 0 + 1 = 1.
                            Dim lANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            Dim lDias_Aguinaldo As Integer
                            Dim lANGUI_ANUAL As Double

                            ' Looks up the row for this worker type and seniority year, where
                            ' seniority counts completed years plus one. Single quotes in the type
                            ' are doubled so the DataTable filter stays well formed, seniority is
                            ' compared as a quoted string, and only the first matching row is
                            ' used.
                            Dim FILAS As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lANTIGUEDAD & "'")
                            If FILAS.Length > 0 Then
                                lDias_Aguinaldo = FILAS(0).Item("dias_aguinaldo")
                                ' Spreading the annual days over 365 gives a per-day factor: 15
                                ' days gives about 0.041096. With no matching row the factor stays
                                ' 0, and so does the bonus.
                                lANGUI_ANUAL = lDias_Aguinaldo / 365.0R
                            End If

                            ' Cap1 is overwritten with the factor, so after this run it no longer
                            ' holds a captured value.
                            mCONCEPTOS.Item("30").Cap1 = lANGUI_ANUAL
                            ' The bonus is the factor times the accrued days (DNOM plus DPEND plus
                            ' the extra day) times the daily salary, for example 0.041096 × (15 +
                            ' 0 + 1) × 400 ≈ 263.01.
                            mCONCEPTOS.Item("30").Total = lANGUI_ANUAL * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + lAguinaldo_confianza) * mTRABAJADOR.SueldoDiario

                            If lEXCE_AGUI > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0.0R
                            Else
                                mCONCEPTOS.Item("30").Exento = lEXCE_AGUI
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - lEXCE_AGUI
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing payment. A captured concept takes the first nonzero Cap value, or 0; an
    ''' uncaptured one keeps whatever Total already holds. The exempt cap is 15 days of UMA or
    ''' minimum wage and is not reduced by any annual accumulation.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        '..................CAPTURAS.............................'
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0.0R Then : .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0.0R Then : .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0.0R Then : .Item("31").Total = .Item("31").Cap3
                            Else : .Item("31").Total = 0.0R
                            End If
                        End If
                        '............CAL EXENTO POR UMA..............'

                        Dim lEXCENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15.0R, gPARAMS02.SalarioMinimoDf * 15.0R)
                        ' Only the part above the cap goes to PGR2: with a cap of 1500 and a Total
                        ' of 2000, EX31 and Exento are 1500, PGR2 grows by 500 and Gravado is 500.
                        If .Item("31").Total > lEXCENTO Then
                            .Item("EX31").Total = lEXCENTO
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = lEXCENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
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
    ''' Same pattern as the 27B function, here for concept 31A: Total is not zeroed, so an
    ''' uncaptured concept adds its existing Total to PGR1, and all of it is taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '----------------------------------------------------------------------'
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                '----------------------------------------------------------------------'
                .Item("31A").Exento = 0.0R
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept takes Cap1, else Cap2, else 0, while an uncaptured one keeps its existing
    ''' Total. Unlike the fixed-amount concepts above, the full Total goes to PGR2 rather than PGR1,
    ''' with no exempt part.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0.0R Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0.0R Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0R
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                '----------------------------------------------------------------------'
                mCONCEPTOS.Item("32B").Exento = 0.0R
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus. A captured value is used as is; otherwise the amount comes from gPARAMS02
    ''' rates chosen by the worker's CategoriaFactor and is then capped. The result is not added to
    ''' PGR1 or PGR2 here and is fully taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lPARA As CLS_CONCEPTO
            With mTRABAJADOR
                Dim lUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lSMG As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lDOMIN As Double = mCONCEPTOS.Item("DNOM").Total
                ' The limit is one UMA (or one minimum wage, depending on AplicaUma = "SI") per
                ' nominal day: a daily value of 100 with DNOM 15 gives a limit of 1500.
                Dim lLIMIT As Double = lUMA * lDOMIN
                ' PREMIO PUNTUALIDAD
                lPARA = mCONCEPTOS.Item("40")
                With lPARA
                    If .Capturado Then
                        If .Cap1 <> 0.0R Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0.0R Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0R Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0R
                        End If
                    Else
                        ' Category C uses the Cp and Cc rates, and any other category uses Sp and
                        ' Sc. If no rate is positive, Total keeps its previous value, and the cap
                        ' still applies to it.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            'TRABAJADORES CON CONFIANZA
                            If gPARAMS02.PremioPuntualidadCp > 0.0 Then
                                ' A per-day rate multiplies UMA by the paid days, DVIG minus DAUS:
                                ' a UMA of 100, Cp of 0.1, DVIG of 15 and DAUS of 1 give 100 × 0.1
                                ' × 14 = 140.
                                .Total = lUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) ' Nivel 4,  quincena
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0.0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc ' Nivel 4 catorcena
                            End If
                        Else
                            'TRABAJADORES SINDICALIZADOS
                            If gPARAMS02.PremioPuntualidadSp > 0.0 Then
                                .Total = lUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) ' Nivel 4,  quincena
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0.0 Then
                                ' The Sc amount is treated as a 15-day amount and prorated by paid
                                ' days: 300 / 15 × 14 = 280.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15.0 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        If .Total >= lLIMIT Then
                            .Total = lLIMIT
                        End If
                    End If
                    .Exento = 0.0R
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' PREMIO PUNTUALIDAD TRABAJO A
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Counts absences beyond DIAST, floored at 0: DAUS 2 and DIAST 1 give 1
                        ' absence.
                        Dim lFALTAS As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        lFALTAS = IIf(lFALTAS < 0.0R, 0, lFALTAS)

                        ' Position groups are matched on the first three or two characters of the
                        ' trimmed ClavePuesto. Each rule assigns in order, so when no rule
                        ' matches, Total keeps its previous value, which is then added to PGR1.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then ' NIVEL A
                            mCONCEPTOS.Item("40B").Total = 300.0R
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then ' NIVEL B
                            mCONCEPTOS.Item("40B").Total = 200.0R
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then ' NIVEL C
                            mCONCEPTOS.Item("40B").Total = 200.0R
                        End If
                        ' In company 001, any absence removes the amount for all three position
                        ' groups.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If lFALTAS > 0.0 Then mCONCEPTOS.Item("40B").Total = 0.0R
                        End If
                        ' This rule for company 005, branch 012, has no absence check of its own
                        ' and sets 100 whatever lFALTAS is.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100.0R
                        End If
                    End If
                End With
                ' The captured or rule-based amount is added whole to PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("40B").Total
                '----------------------------------------------------------------------'
                .Item("40B").Exento = 0.0R
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Attendance bonus, computed like the punctuality bonus but for concept 41 with the
    ''' PremioAsistencia rates. The result is not added to any accumulator here.
    ''' </summary>
    Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lPARA As CLS_CONCEPTO
        Try
            With mTRABAJADOR
                Dim lUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lSMG As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lDOMIN As Double = mCONCEPTOS.Item("DNOM").Total
                Dim lLIMIT As Double = lUMA * lDOMIN
                ' PREMIO ASISTENCIA
                lPARA = mCONCEPTOS.Item("41")
                With lPARA
                    If .Capturado Then
                        If .Cap1 <> 0.0R Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0.0R Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0R Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0R
                        End If
                    Else

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            'TRABAJADORES CON CONFIANZA
                            If gPARAMS02.PremioAsistenciaCp > 0.0 Then
                                .Total = lUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) ' Nivel 2,  quincena
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0.0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc ' Nivel 2 catorcena
                            End If
                        Else
                            'TRABAJADORES SINDICALIZADOS
                            If gPARAMS02.PremioAsistenciaSc > 0.0 Then
                                ' For non-C workers the order is reversed compared with concept
                                ' 40: the prorated Sc amount is checked before the per-day Sp
                                ' rate, so Sc wins when both are positive.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15.0 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) ' Nivel 2,  quincena
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0.0 Then
                                .Total = lUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) ' Nivel 2,  quincena
                            End If
                        End If
                        ' Computed amounts are capped at one UMA or minimum wage per nominal day,
                        ' as for concept 40; captured values skip the cap.
                        If .Total >= lLIMIT Then
                            .Total = lLIMIT
                        End If
                    End If
                    .Exento = 0.0R
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region ' Formulas



End Class
