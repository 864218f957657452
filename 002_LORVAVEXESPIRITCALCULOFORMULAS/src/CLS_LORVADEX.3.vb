' Computes a worker's pay concepts for one period by reading and writing entries, keyed by concept
' code, in a shared concept collection. Each method picks a Total from the captured values Cap1,
' Cap2 and Cap3, or from a formula on the daily salary, other concepts' totals or global
' parameters. It then splits Total into Exento and Gravado, and Gravado is always Total minus
' Exento. Totals are added with += to the accumulators PGR1 or PGR2, and to PERC for concept 40,
' so the caller must reset them first, call each method once per run, and compute the concepts
' read here beforehand. Errors are only shown in a message box, so a failed concept leaves partial
' results and the run continues.
Option Strict Off
Option Explicit On


Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

#Region "   PERCEPCIONES"

    '*******************************************************
    '*
    '* PERCEPCIONES
    '*
    '*******************************************************
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The results are written into the collection, and the function returns no value of its
        ' own.
        With mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Try
                If .Item("21A").Capturado Then
                    ' The formula needs both Cap1 and Cap2 to be nonzero, and Cap2 is a
                    ' percentage; for example, Cap1=6, SueldoDiario=200 and Cap2=25 give
                    ' 6*200*0.25=300. Otherwise a nonzero Cap3 is used as a fixed amount, and if
                    ' Cap3 is also zero, Total keeps its previous value.
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRA.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' PGR1 receives Total even when the concept is not captured, so an uncaptured
                ' concept still adds whatever Total it already holds.
                .Item("PGR1").Total += .Item("21A").Total
                ' With Exento at zero, the whole Total is taxable.
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            Catch ex As Exception
                ' Any failure, such as a missing key, stops the remaining steps, so PGR1 may
                ' already have been increased while Exento and Gravado were not updated.
                MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_22_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Capturado is not checked here: the first nonzero of Cap1, Cap2 and Cap3 becomes
                ' Total, and if all three are zero, Total keeps its previous value.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            Catch ex As Exception
                MessageBox.Show("p_22_COMPENSACION_EXTRAORDINARIA_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_23_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDPEND As Double = 0
            Try
                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        ' Cap1 multiplies the sum of the DVIG and DPEND totals, so those concepts
                        ' must be computed first; for example, Cap1=50 with DVIG=14 and DPEND=1
                        ' gives 750.
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    ElseIf .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    ElseIf .Item("23").Cap3 <> 0 Then
                        .Item("23").Total = .Item("23").Cap3
                    Else
                        ' Unlike concept 22, a captured concept with all three values at zero is
                        ' forced to zero here instead of keeping its old Total.
                        .Item("23").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            Catch ex As Exception
                MessageBox.Show("p_23_COMPENSACION_EXTRAORDINARIA_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22, ignoring Capturado, and adds
                ' the result to PGR1.
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            Catch ex As Exception
                MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22; when all values are zero, the
                ' stale Total is still added to PGR1.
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
            Catch ex As Exception
                MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_27_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22, without checking Capturado.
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
            Catch ex As Exception
                MessageBox.Show("p_27_COMPENSACION_RENTA_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_28_REMONERACION_VARIABLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Total is reset first, so only a captured Cap1 survives; Cap2 and Cap3 are
                ' ignored.
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                ' Concept 28 is not added to PGR1, PGR2 or PERC, unlike its neighbours.
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            Catch ex As Exception
                MessageBox.Show("p_28_REMONERACION_VARIABLE_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22, and the result goes fully
                ' taxable into PGR1.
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
            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' This method is Overridable, so a derived class can replace the calculation; mANUALES
    ''' supplies the year-to-date accumulated EX30 used to shrink the exemption.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mLimiteExento As Double
                ' When captured, Cap1 is multiplied by the daily salary, with Cap2 as a direct
                ' amount and zero as the fallback; when not captured, Cap1 times the daily salary
                ' is always used.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = (.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                ' The exemption is 30 times the zone minimum wage, minus the EX30 already exempted
                ' this year.
                mLimiteExento = gPARAMS02.SalarioMinimoZona * 30
                ' The comparison uses string forms, so doubles that print the same count as an
                ' exhausted limit, which is set to zero.
                If CStr(mLimiteExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mLimiteExento = 0
                Else
                    mLimiteExento = mLimiteExento - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' A limit at or below zero becomes 0.01, so at least 0.01 is always exempt; for
                ' example, with the limit used up and Total 800, Exento=0.01 and Gravado=799.99.
                mLimiteExento = IIf(mLimiteExento <= 0, 0.01, mLimiteExento)
                ' Over the limit, only the excess goes to PGR2; for example, minimum 100 gives
                ' limit 3000, and with 2500 accumulated the limit is 500, so Total 800 yields
                ' EX30=500 and PGR2 increases by 300.
                If .Item("30").Total > mLimiteExento Then
                    .Item("EX30").Total = mLimiteExento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mLimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the limit, everything is exempt and PGR2 increases by zero.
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

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22; when all values are zero, the
                ' previous Total is taxed below.
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                ' The limit is 15 times the minimum wage returned for this worker and period, with
                ' no annual accumulation subtracted.
                Dim mLimiteExento As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' For example, a minimum of 100 gives a limit of 1500, so Total 2000 yields
                ' EX31=1500 and PGR2 increases by 500.
                If .Item("31").Total > mLimiteExento Then
                    .Item("EX31").Total = mLimiteExento
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mLimiteExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Inactive workers always get zero, whatever was captured.
                If mTRABAJADOR.Activo Then
                    With .Item("31A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            End If
                        Else
                            ' When the concept is uncaptured and the trimmed worker type begins
                            ' with "S", the amount is 25 times concept 31's Cap3 minus concept
                            ' 31's Total, floored at zero; for example, 25*100-2000=500. Concept
                            ' 31 must therefore be computed first.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                .Total = (mCONCEPTOS.Item("31").Cap3 * 25)
                                .Total = .Total - mCONCEPTOS.Item("31").Total
                                If .Total < 0 Then .Total = 0
                            Else
                                ' Other worker types, including an empty type, for which Mid
                                ' returns an empty string, get zero.
                                mCONCEPTOS.Item("31A").Total = 0
                            End If
                        End If
                    End With
                Else
                    .Item("31A").Total = 0
                End If
                ' The whole 31A amount goes to PGR2 with no exemption.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            Catch ex As Exception
                MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same first-nonzero rule as concept 22, but the result goes to PGR1
                ' rather than PGR2.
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
            Catch ex As Exception
                MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Only a captured Cap1 replaces Total; otherwise the existing Total is accumulated
                ' and taxed.
                If .Item("31C").Capturado Then .Item("31C").Total = .Item("31C").Cap1
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            Catch ex As Exception
                MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Only Cap1 and Cap2 are considered, and Cap3 is ignored; a captured concept with
                ' both at zero becomes zero.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' This concept accumulates into PGR2, not PGR1.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
            End Try
        End With
    End Function


    Public Function p_34_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Only a captured Cap1 replaces Total; otherwise the existing Total is still added
                ' to PGR1.
                If .Item("34").Capturado Then .Item("34").Total = .Item("34").Cap1
                .Item("PGR1").Total += .Item("34").Total
                .Item("34").Exento = 0
                .Item("34").Gravado = .Item("34").Total - .Item("34").Exento
            Catch ex As Exception
                MessageBox.Show("p_34_AYUDA_RENTA_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_35_MANUNTENCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Follows the same rule as concept 34: a captured Cap1, or else the previous
                ' Total.
                If .Item("35").Capturado Then .Item("35").Total = .Item("35").Cap1
                .Item("PGR1").Total += .Item("35").Total
                .Item("35").Exento = 0
                .Item("35").Gravado = .Item("35").Total - .Item("35").Exento
            Catch ex As Exception
                MessageBox.Show("p_35_MANUNTENCION_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Try
                Dim mWhere As String
                Dim mDiasFaltas As Double
                Dim mARRDTFALTAS() As DataRow
                ' Builds a DataTable.Select filter for the worker's key, with quotes doubled for
                ' the literal, for fha194 within the period cut dates formatted dd/MM/yyyy, and
                ' for tipo F or S.
                mWhere = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & _
                         "') and (fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & _
                         "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                mARRDTFALTAS = gdtFALTAS.Select(mWhere)
                ' Each matching row counts as one absence, and any absence zeroes the premium, but
                ' only on the uncaptured path.
                mDiasFaltas = mARRDTFALTAS.Length

                ' Captured values bypass both the absence check and the salary threshold.
                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    ' The threshold is 20% of the minimum wage divided by 0.0833; for example, a
                    ' minimum of 100 gives 20/0.0833, about 240.10, which is compared with the
                    ' daily salary.
                    Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    Dim mPorcSalario20 As Double = mSalarioMinimo * 0.2
                    Dim mSueldoMinimoMensual As Double = mPorcSalario20 / 0.0833
                    '==============================================================================================
                    If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            ' A nonzero day-based factor multiplies the summed DVIG, DVAC, DPEND
                            ' and DPXP totals; otherwise the second factor multiplies the totals
                            ' of 01, 02P, 05 and 20. Either way, 0.5 is subtracted, so 15 days
                            ' with a factor of 10 give 149.5. If both factors are zero, Total is
                            ' unchanged.
                            .Item("40").Total = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total) * gPARAMS02.PremioPuntualidadSc
                            .Item("40").Total = .Item("40").Total - 0.5
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            .Item("40").Total = .Item("40").Total - 0.5
                        End If
                    Else
                        '------ esto es para los trabajadores de confianza
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            ' This is the same day-based rule applied with the Cc parameter.
                            .Item("40").Total = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total) * gPARAMS02.PremioPuntualidadCc
                            .Item("40").Total = .Item("40").Total - 0.5
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            .Item("40").Total = .Item("40").Total - 0.5
                        End If
                    End If
                    '==============================================================================================
                    If mTRA.SueldoDiario < mSueldoMinimoMensual OrElse mDiasFaltas > 0 Then
                        .Item("40").Total = 0
                    End If
                End If

                ' Only this concept also adds to PERC, besides PGR1.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            Catch ex As Exception
                MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
            End Try
        End With
    End Function
#End Region

End Class
