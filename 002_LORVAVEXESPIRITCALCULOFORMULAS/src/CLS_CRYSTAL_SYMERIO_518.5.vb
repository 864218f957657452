' Computes individual payroll concepts for one worker and period by reading and writing entries of
' a concept collection keyed by code strings such as "27B", "30" or "PGR1". Each method fills an
' entry's Total from captured amounts (Cap1 to Cap3) or from a formula, then splits it into Exento
' and Gravado, where Gravado is always Total minus Exento. Several methods also add the taxable
' amount to the accumulators PGR1 or PGR2, so calling one twice in a run adds its amount twice.
' Results are delivered only by changing the collection; no method assigns a return value. Any
' exception is shown in a message box and ends that method, keeping whatever entries it had
' already written.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' When Capturado is false, Total is not reset here, so it keeps whatever value the entry
    ''' already held and that amount is still added to PGR1. The whole Total is taxable because
    ''' Exento is fixed at zero.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1 ' CANTIDAD CAPTURADA
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0#
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the gasoline concept, but Total is zeroed first, so an uncaptured entry adds
    ''' nothing to PGR1. Example: captured with Cap1 = 400 gives Total 400, PGR1 +400, Exento 0 and
    ''' Gravado 400.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("27D").Total = 0
                    If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1 ' CANTIDAD CAPTURADA
                    .Item("PGR1").Total += .Item("27D").Total
                    .Item("27D").Exento = 0#
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the transport concept for entry 27E: zero the total, take Cap1 only when captured,
    ''' and add all of it to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("27E").Total = 0
                    If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1 ' CANTIDAD CAPTURADA
                    .Item("PGR1").Total += .Item("27E").Total
                    .Item("27E").Exento = 0#
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same zero-then-capture pattern for entry 28, with the full amount added to PGR1 and taxed.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("28").Total = 0
                    If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1 ' CANTIDAD CAPTURADA
                    .Item("PGR1").Total += .Item("28").Total
                    .Item("28").Exento = 0#
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Unlike its neighbours, this method does not add the amount to PGR1; only entry 29 itself
    ''' gets Total, Exento 0 and Gravado. Entry 29 is also written by p_29_OTRAS_PERCEPCIONES_,
    ''' which does add to PGR1, so whichever of the two runs decides whether the amount reaches
    ''' PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("29").Total = 0
                    If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1 ' CANTIDAD CAPTURADA
                    .Item("29").Exento = 0#
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same zero-then-capture pattern for entry 29B, adding the full amount to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mPERIODO
                With mCONCEPTOS
                    .Item("29B").Total = 0
                    If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1 ' CANTIDAD CAPTURADA
                    .Item("PGR1").Total += .Item("29B").Total
                    .Item("29B").Exento = 0#
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 = 0
    ''' and Cap2 = 250 give 250. If all three are zero, Total is left untouched rather than zeroed,
    ''' and that prior value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1 ' CANTIDAD CAPTURADA
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2 ' CANTIDAD CAPTURADA
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3 ' CANTIDAD CAPTURADA
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace the rule. Total is days times SueldoDiario,
    ''' using Cap1 as the number of days, whether or not the entry is captured. A captured entry
    ''' with Cap1 = 0 takes Cap2 as a direct amount instead. For example, Cap1 = 15 and SueldoDiario
    ''' 200 give 3000. The exempt part is capped by a limit that shrinks by what EX30 has already
    ''' accumulated for the year in mANUALES, and any excess goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim EX_MAXIMO As Double = 0


            'calculo total
            If mCONCEPTOS("30").Capturado Then 'AGUINALDO // AGUINALDO PARTE PROPORCIONAL
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else 'AGUINALDO PARTE PROPORCIONAL
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The annual exempt ceiling is 30 times the daily value chosen by Exento_UMA; for
            ' example, UMA_Diario 100 gives 3000.
            EX_MAXIMO = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'calculo de exedentes
            If CStr(EX_MAXIMO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                EX_MAXIMO = 0
            Else
                EX_MAXIMO -= mANUALES("EX30").AcumuladoAnual
            End If
            ' An annual accumulation above the ceiling would make the limit negative; clamping to
            ' zero means nothing is exempt rather than a negative exemption.
            EX_MAXIMO = IIf(EX_MAXIMO <= 0, 0, EX_MAXIMO)

            ' Example with a 2000 limit: Total 2500 gives EX30 2000, PGR2 +500, Exento 2000 and
            ' Gravado 500. Total 1500 goes to the other branch, where all of it is exempt and PGR2
            ' gains zero.
            If mCONCEPTOS("30").Total > EX_MAXIMO Then
                mCONCEPTOS("EX30").Total = EX_MAXIMO
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = EX_MAXIMO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable variant that prorates the amount over the days in the run. Unlike
    ''' p_30_AGUINALDO_, the 30-day ceiling is not reduced by annual accumulations, because mANUALES
    ''' is not read, and nothing is added to PGR2. EX30 receives the exempt amount in both branches.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim sem As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim EX_MAXIMO As Double = (sem) * 30
                        ' These are the days in the month of the period's start date; only a
                        ' 31-day month can earn the extra day below.
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        If .Item("30").Capturado Then
                            ' A captured entry takes Cap1 as an amount here, not as a number of
                            ' days as in p_30_AGUINALDO_.
                            .Item("30").Total = .Item("30").Cap1

                            ' The comparison is strict, so a Total equal to the ceiling goes to
                            ' the Else branch, which still gives Gravado 0.
                            If EX_MAXIMO > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = EX_MAXIMO
                                .Item("30").Gravado = .Item("30").Total - EX_MAXIMO
                            End If

                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            Dim DiaMasConfianza As Integer = 0

                            ' One extra day is paid only when all five conditions hold: a 31-day
                            ' month, a period category starting with Q, IsMesFin true, a worker
                            ' type starting with C, and the PagoConfianza parameter on. And
                            ' evaluates every operand rather than short-circuiting.
                            If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                DiaMasConfianza = 1
                            End If
                            ' Completed years plus one. Hired in December with the period ending
                            ' the next January gives 1.
                            Dim ano As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Looks up the row in dbTIPOSINTEGRACION by worker type and seniority
                            ' year. Single quotes in the type are doubled so they cannot break the
                            ' filter expression. Only the first matching row is used.
                            Dim sTIPOINT() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ano & "'")
                            Dim dias_aguinaldo As Integer
                            Dim FACTOR_AGUINALDO As Double
                            ' With no matching row, dias_aguinaldo and FACTOR_AGUINALDO stay 0, so
                            ' Total becomes 0.
                            If sTIPOINT.Length > 0 Then
                                dias_aguinaldo = sTIPOINT(0).Item("dias_aguinaldo")
                                ' Integer days divided by 365 give a Double factor, for example 15
                                ' / 365 ≈ 0.041096.
                                FACTOR_AGUINALDO = dias_aguinaldo / 365
                            End If
                            ' Cap1 is overwritten with the factor, so after this run Cap1 holds a
                            ' fraction rather than a captured value.
                            .Item("30").Cap1 = FACTOR_AGUINALDO
                            ' The days counted are DNOM plus DPEND plus the optional extra day.
                            ' Example: factor 0.041096 with 15 + 0 + 1 = 16 days and SueldoDiario
                            ' 500 gives about 328.77.
                            .Item("30").Total = FACTOR_AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + DiaMasConfianza) * mTRABAJADOR.SueldoDiario
                            If EX_MAXIMO > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = EX_MAXIMO
                                .Item("30").Gravado = .Item("30").Total - EX_MAXIMO
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1 to Cap3 only for a captured entry; an uncaptured entry keeps
    ''' its prior Total. The ceiling is 15 times the daily UMA or minimum-wage value, with no annual
    ''' reduction.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'calculo total PTU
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
                        Dim EX_MAXIMO As Double = IIf(.Item("31").Exento_UMA, (gPARAMS02.UMA_Diario) * 15, gPARAMS02.SalarioMinimoDf * 15)

                        'calculo de exedentes
                        If .Item("31").Total > EX_MAXIMO Then
                            .Item("EX31").Total = EX_MAXIMO
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = EX_MAXIMO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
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
    ''' Same as the gasoline concept: no reset, Cap1 only when captured, and the full amount added
    ''' to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1 ' CANTIDAD CAPTURADA
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured entries take Cap1, else Cap2, else zero; uncaptured entries keep their prior Total.
    ''' The whole Total is added to PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If

                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured entries take the first nonzero capture with no ceiling. Otherwise a formula applies
    ''' only to category C workers of the four listed types, and other workers keep their prior
    ''' Total. Either uncaptured path is then clamped to the ceiling. Exento is zero, and nothing is
    ''' added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim sem As Double = 0
                Dim sem_symerio As Double = 0

                sem = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                sem_symerio = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim EX_REFERENCIA As Double = mCONCEPTOS("DNOM").Total
                ' The ceiling is the daily value times the DNOM days, for example 100 × 15 = 1500.
                Dim EX_MAXIMO As Double = sem * EX_REFERENCIA

                With mCONCEPTOS("40")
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

                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then
                                ' The per-day rate PremioPuntualidadCp takes precedence; the fixed
                                ' amount PremioPuntualidadCc is used only when that rate is not
                                ' positive. Example: sem 100, Cp 0.1, DVIG 15 and DAUS 2 give 100
                                ' × 0.1 × 13 = 130, under a 1500 ceiling. If both parameters are
                                ' zero, Total stays as it was.
                                If gPARAMS02.PremioPuntualidadCp > 0 Then
                                    .Total = sem * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If

                            End If
                        End If
                        ' The clamp applies only to the uncaptured path, so a captured amount may
                        ' exceed the ceiling.
                        If .Total >= EX_MAXIMO Then
                            .Total = EX_MAXIMO
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured entries take Cap1. Otherwise fixed amounts are assigned by company, branch and
    ''' position prefix. The checks run in order, so a later match overrides an earlier one, and a
    ''' worker who matches none keeps the prior Total. The Total is then added in full to PGR1 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim ua As Double

                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else

                        ' ua is DAUS minus DIAST, floored at zero; for example 3 − 1 = 2, while 1
                        ' − 3 gives 0.
                        ua = (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total)
                        ua = IIf(ua < 0, 0, ua)

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' Any positive ua cancels the amount for the three company 001 prefixes.
                        ' For example, position 1885 with ua 2 is set to 300 and then to 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If ua > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If

                        ' This check runs after the cancellation, so the amount of 100 is not
                        ' affected by ua.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, but with entry 41 and the PremioAsistencia
    ''' parameters. Captured amounts have no ceiling; otherwise the type-restricted formula is
    ''' clamped to sem times DNOM days. The result is fully taxable and not added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim EX_MAXIMO As Double = 0
        Dim ua As Double
        Try


            With mTRABAJADOR
                Dim sem As Double = 0
                Dim sem_symerio As Double = 0

                sem = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                sem_symerio = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim EX_REFERENCIA As Double = mCONCEPTOS("DNOM").Total
                EX_MAXIMO = sem * EX_REFERENCIA

                With mCONCEPTOS("41")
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
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then
                                ' The per-day rate comes first, and the fixed amount is used only
                                ' if the rate is not positive. For example, sem 100, Cp 0.2, DVIG
                                ' 15 and DAUS 0 give 300.
                                If gPARAMS02.PremioAsistenciaCp > 0 Then
                                    .Total = sem * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc
                                End If

                            End If
                        End If
                        ' As in p_40_PremioPuntualidad, only uncaptured amounts are clamped to the
                        ' ceiling.
                        If .Total >= EX_MAXIMO Then
                            .Total = EX_MAXIMO
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
