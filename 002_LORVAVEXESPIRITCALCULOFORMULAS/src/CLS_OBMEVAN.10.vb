' Calculates individual payroll concepts for one worker and period, each method working on the
' shared concept collection passed as mCONCEPTOS. A method either takes a captured amount from
' Cap1, Cap2 or Cap3 or derives one from day counts, the daily salary and the global gPARAMS02
' parameters. It then caps or splits that Total into Exento and Gravado, and for some concepts
' adds to the running PGR1 or PGR2 totals. Several methods read concepts such as DNOM, DPEND,
' DINCAP, DAUS, 01 or 20 and depend on those being filled first; p_41 and p_30_AGUINALDONOM_ also
' query the gdtFALTAS and dbTIPOSINTEGRACION tables. Every method catches its own exceptions,
' shows them in a MessageBox and returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only a captured concept keeps an amount: Cap1 becomes Total, all of it is taxable, and the
    ''' full Total is added to PGR1. For example, Cap1 500 gives Total 500, Gravado 500 and adds 500
    ''' to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The reset means an uncaptured 29B adds 0 to PGR1 rather than a Total left from
                ' an earlier run.
                .Item("29B").Total = 0.0#
                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0.0#
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked and Total is not reset here, so when Cap1, Cap2 and Cap3 are all
    ''' zero, Total keeps whatever value it already held and that value still goes into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The first non-zero capture wins. With Cap1 0, Cap2 250 and Cap3 100, Total is
                ' 250.
                If .Item("29").Cap1 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0.0# Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#Region "AGUINALDO"
    ' 177 AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Computes the aguinaldo amount and splits it against an annual exempt cap held in
        ' mANUALES. The taxable excess goes to PGR2, and EX30 receives the exempt part.
        Dim uExento, Exento As Double
        Try

            ' When captured, Cap1 is multiplied by the daily salary, Cap2 is taken as a ready
            ' amount, and otherwise Total is 0. When not captured, Cap1 times the daily salary is
            ' used regardless.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0.0# Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0#
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' The cap is 30 times either the daily UMA or the minimum wage, depending on
            ' Exento_UMA. The exemption already used this year (EX30 in mANUALES) is subtracted,
            ' so the cap shrinks across payments in the same year.
            Exento = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            Exento = Exento - mANUALES.Item("EX30").AcumuladoAnual
            ' The floor at zero keeps the exempt amount from going negative once the yearly cap is
            ' used up. For example, with UMA 100 the cap is 3000; with 1000 already accumulated it
            ' becomes 2000, and a Total of 5000 then gives EX30 2000, Gravado 3000 and 3000 added
            ' to PGR2.
            Exento = IIf(Exento < 0.0#, 0, Exento)
            If mCONCEPTOS.Item("30").Total > Exento Then
                mCONCEPTOS.Item("EX30").Total = Exento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = Exento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' In this branch the whole Total is exempt, so the PGR2 addition below is always
                ' 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A variant of the aguinaldo calculation. Its cap is 30 times the daily base without
    ''' subtracting any annual accumulation, and it never adds to PGR2. When the concept is not
    ''' captured, Total comes from aguinaldo days looked up by worker type and seniority, applied to
    ''' the period's paid days.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim uDiasAguinaldo As Integer, uAntiguedad As Integer, uAguinaldo As Double
                ' IIf evaluates both arguments and returns Object. The result is converted to
                ' Double on assignment.
                Dim uExentoD As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim uTopeExento As Double = uExentoD * 30
                ' Only used below to test whether the period's starting month has 31 days.
                Dim uDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim uVeces As Integer
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' A Total exactly equal to the cap falls to the Else branch. That yields the
                    ' same split: all exempt and nothing taxable.
                    If uTopeExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0#
                    Else
                        .Item("30").Exento = uTopeExento
                        .Item("30").Gravado = .Item("30").Total - uTopeExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    uVeces = 0
                    ' All five conditions must hold: a 31-day month, a category starting with Q,
                    ' the month-end period, a worker type starting with C, and PagoConfianza set.
                    ' When they do, one extra day is added to the day count. VB's And evaluates
                    ' every operand, with no short-circuit.
                    If uDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And
                        Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        uVeces = 1
                    End If

                    ' Completed years plus one, so the first year counts as 1. Hiring in late
                    ' December with a period ending in mid-January of the next year gives 1.
                    uAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    Dim registros() As DataRow
                    ' Single quotes in the worker type are doubled so the DataTable filter
                    ' expression stays well formed. The seniority is compared as a quoted literal.
                    registros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & uAntiguedad & "'")

                    ' When no row matches, uAguinaldo stays 0, so Total, Exento and EX30 all
                    ' become 0. With dias_aguinaldo 15 the daily factor is 15/365, about 0.0411.
                    If registros.Length > 0 Then
                        uDiasAguinaldo = registros(0)("dias_aguinaldo")
                        uAguinaldo = uDiasAguinaldo / 365
                    End If
                    ' Cap1 is overwritten with the computed factor, so later code reading Cap1 on
                    ' an uncaptured 30 sees this fraction.
                    .Item("30").Cap1 = uAguinaldo



                    ' Factor times (DNOM + DPEND + extra day) times the daily salary. For example,
                    ' 15/365 × (14 + 1 + 0) × 200 ≈ 123.29, which stays under a 3000 cap and is
                    ' fully exempt.
                    .Item("30").Total = uAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + uVeces) * mTRABAJADOR.SueldoDiario
                    If uTopeExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0#
                    Else
                        .Item("30").Exento = uTopeExento
                        .Item("30").Gravado = .Item("30").Total - uTopeExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

#End Region

    ' 178 PTU PAGO
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Total is assigned only when the concept is captured, so an uncaptured 31 keeps its
        ' existing Total. The exempt cap is 15 times the daily base, with no annual deduction.
        ' Only the With mCONCEPTOS block is used by the .Item calls.
        Dim Exento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0.0# Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0.0# Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0.0# Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0.0#
                            End If
                        End If

                        ' For example, with UMA 100 the cap is 1500. A Total of 4000 then gives
                        ' EX31 1500 and Gravado 2500, and adds 2500 to PGR2.
                        Exento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("31").Total > Exento Then
                            .Item("EX31").Total = Exento
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = Exento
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

    '200 GRATIFICACION ESPECIAL
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Follows the same pattern as 29B except that Total is not reset first, so an uncaptured
        ' 31A adds its existing Total to PGR1 as fully taxable.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    '203 GRATIFICACION RETIRO
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' When captured, the first non-zero of Cap1 and Cap2 wins, and both zero gives 0. The
        ' whole Total is taxable and is added to PGR2 rather than PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else : mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#Region "PREMIO PUNTUALIDAD"
    ' 179

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Computes the punctuality bonus. It uses the captured Cap1, or else a per-day rate or a
        ' percentage of earned concepts chosen by category and payroll type. The result is capped
        ' at the daily base times paid days and zeroed when DAUS has any value. It is fully
        ' taxable and is not added to PGR1 or PGR2.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim uAsistencia As Double = .Item("02G").Cap1
                        Dim uUno As Double = .Item("02G").Cap2
                        Dim uDos As Double = .Item("02G").Cap3
                        Dim uCinco As Double = .Item("DVAC").Total + .Item("DVAA").Total
                        Dim uFaltasEx As Double = .Item("02T").Cap1
                        Dim uIncapacidades As Double = .Item("DINCAP").Total
                        Dim uVeces As Double
                        Dim uSQL As String
                        uSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                     "(fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") &
                     "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                     "(tipo='F' or tipo='I' or tipo='S')"

                        Dim dr() As DataRow = gdtFALTAS.Select(uSQL)
                        Dim uExistenFaltas As Double
                        uExistenFaltas = dr.Length

                        Dim uValorUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim gTopeExento As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Paid days are the sum of six day concepts minus incapacity days, floored
                        ' at 0. For example, DNOM 14, DPEND 1 and DINCAP 2 give 13 days, and with
                        ' UMA 100 the cap is 1300.
                        Dim uDiasPagados As Double = .Item("DPEND").Total + .Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total +
                                                     .Item("DVAA").Total + .Item("SEPVA").Total
                        uDiasPagados = uDiasPagados - .Item("DINCAP").Total
                        uDiasPagados = IIf(uDiasPagados < 0.0#, 0, uDiasPagados)
                        Dim uTopeExentoIMSS As Double = uValorUMA * uDiasPagados
                        Dim uPagoDiario As Double
                        ' The divisor is 7 for any category starting with S and 15 for every other
                        ' category.
                        uPagoDiario = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
                        With mCONCEPTOS.Item("40")
                            If .Capturado = True Then
                                .Total = .Cap1
                            Else
                                ' An uncaptured concept in any other category and payroll type
                                ' combination keeps whatever Total it held before, and the cap and
                                ' DAUS rules below still apply to it.
                                If mPERIODO.Categoria.Trim = "SEMANAL" And (mPERIODO.TipoNomina = "1" Or mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "4") Then
                                    If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                        ' Per-day rate times paid days. PremioPuntualidadSc 350
                                        ' over 7 days is 50 per day, so 6 days give 300.
                                        ' uPagoDiario is 7 for weekly and 15 otherwise.
                                        .Total = (gPARAMS02.PremioPuntualidadSc / uPagoDiario) * uDiasPagados
                                    ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                        ' The rate is applied to the sum of the 01, 05, 20 and 20F
                                        ' totals, so those concepts must already be calculated
                                        ' when this runs.
                                        .Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20F").Total) * gPARAMS02.PremioPuntualidadSp
                                    End If
                                End If
                                If mPERIODO.Categoria.Trim = "QUINCENAL" And mPERIODO.TipoNomina = "2" Then
                                    If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                        .Total = (gPARAMS02.PremioPuntualidadCc / uPagoDiario) * uDiasPagados
                                    ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                        .Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20F").Total) * gPARAMS02.PremioPuntualidadCp
                                    End If
                                End If
                            End If
                            ' The cap applies to captured amounts too, so a Cap1 above base × paid
                            ' days is cut down.
                            If .Total >= uTopeExentoIMSS Then
                                .Total = uTopeExentoIMSS
                            End If

                            ' Any non-zero DAUS removes the bonus entirely, whether it was
                            ' captured or computed.
                            If mCONCEPTOS.Item("DAUS").Total <> 0.0# Then
                                .Total = 0.00#
                            End If

                            .Exento = 0
                            .Gravado = .Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Works like 31A: a captured Cap1 becomes Total, the existing Total is used otherwise, and
        ' all of it is taxable and added to PGR1.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado = True Then mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0.0#
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function
#End Region

    ' 180 PREMIO POR ASISTENCIA

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Computes the attendance bonus. Captured values come from the first non-zero of Cap1 to
        ' Cap3. Otherwise it uses a per-day rate or base × factor × valid days by category and
        ' payroll type, caps the result, and recalculates it when absence rows exist. Any
        ' incapacity, DIASM or DAUS days zero it. It is fully taxable and is not added to PGR1 or
        ' PGR2.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim uFaltas As String
                        uFaltas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                     "(fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") &
                     "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                     "(tipo='F' or tipo='I' or tipo='S')"

                        Dim dr() As DataRow = gdtFALTAS.Select(uFaltas)
                        Dim uExistenFaltas As Double
                        uExistenFaltas = dr.Length

                        Dim uValorUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim gTopeExento As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim uDiasPagados = .Item("DPEND").Total + .Item("DNOM").Total + .Item("DVAC").Total +
                                           .Item("SEPD").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        uDiasPagados = uDiasPagados - .Item("DINCAP").Total
                        uDiasPagados = IIf(uDiasPagados < 0.0#, 0, uDiasPagados)
                        Dim uTopeExentoIMSS As Double = uValorUMA * uDiasPagados

                        With mCONCEPTOS.Item("41")
                            If .Capturado = True Then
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
                                Dim uPagoDiario As Double
                                Dim uDiasVigentes As Double
                                ' InStr returns a position, and any non-zero position counts as
                                ' True. Wrapping the key in commas keeps key 12 from matching 123,
                                ' so the list needs a comma before its first key and after its
                                ' last. Exiting here skips every later step, leaving Total, Exento
                                ' and Gravado as they were.
                                If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then
                                    Exit Function
                                End If
                                ' With PagoVigencia set to NO, DAUS days are subtracted and the
                                ' result is floored at 0. Any other value counts DVIG, SEPD and
                                ' DPEND in full.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    uDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                                    uDiasVigentes = IIf(uDiasVigentes < 0.0#, 0, uDiasVigentes)
                                Else
                                    uDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                End If

                                ' For categories starting with neither Q nor S, uPagoDiario stays
                                ' 0. Those categories can only reach the Else branch below, which
                                ' does not divide by it.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                    uPagoDiario = 15
                                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    uPagoDiario = 7
                                End If
                                .Total = 0.0#
                                ' The Else branch covers every other combination, including
                                ' SEMANAL with payroll type 2. For example, weekly Sc 140 over 7
                                ' with 6 paid days gives 120.
                                If mPERIODO.Categoria.Trim = "SEMANAL" And (mPERIODO.TipoNomina = "1" Or mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "4") Then
                                    If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                        .Total = (gPARAMS02.PremioAsistenciaSc / uPagoDiario) * uDiasPagados
                                    ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                        ' Here the parameter acts as a multiplier on the daily
                                        ' base for each valid day. For example, base 100, factor
                                        ' 0.1 and 13 days give 130.
                                        .Total = uValorUMA * CDbl(gPARAMS02.PremioAsistenciaSp) * uDiasVigentes
                                    End If
                                ElseIf mPERIODO.Categoria.Trim = "QUINCENAL" And mPERIODO.TipoNomina = "2" Then
                                    .Total = (gPARAMS02.PremioAsistenciaCc / uPagoDiario) * uDiasPagados
                                Else
                                    .Total = uValorUMA * CDbl(gPARAMS02.PremioAsistenciaCp) * uDiasVigentes
                                End If
                                ' The cap is applied before the absence recalculation below, so
                                ' that recalculated amount is not capped.
                                If .Total >= uTopeExentoIMSS Then
                                    .Total = uTopeExentoIMSS
                                End If

                                ' When at least one absence row exists, the total is rebuilt from
                                ' the per-day rate times valid days. For example, Cc 150 gives 150
                                ' × 2 / 15 = 20 per day, and 13 days give 260. Other category and
                                ' type combinations keep the capped value.
                                If uExistenFaltas <> 0 Then
                                    If mPERIODO.Categoria.Trim = "QUINCENAL" And mPERIODO.TipoNomina = "2" Then
                                        .Total = gPARAMS02.PremioAsistenciaCc * 2 / 15
                                        .Total = .Total * uDiasVigentes
                                    ElseIf mPERIODO.Categoria.Trim = "SEMANAL" And (mPERIODO.TipoNomina = "1" Or mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "4") Then
                                        .Total = gPARAMS02.PremioAsistenciaSc / 7
                                        .Total = .Total * uDiasVigentes
                                    End If
                                End If
                            End If
                            ' Any incapacity, DIASM or DAUS days zero the bonus, captured amounts
                            ' included.
                            If mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DAUS").Total <> 0.0# Then
                                .Total = 0.0#
                            End If
                            .Exento = 0
                            .Gravado = .Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' When captured, Cap2 wins if non-zero, otherwise Cap1 is used. An uncaptured 41A keeps
        ' its existing Total. The full amount is taxable and is added to PGR1.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("41A").Capturado = True Then
                            If mCONCEPTOS.Item("41A").Cap2 <> 0.0# Then
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                            Else
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                            End If
                        End If
                    End With
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                    mCONCEPTOS.Item("41A").Exento = 0.0#
                    mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

End Class
