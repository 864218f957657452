' Computes the amounts of numbered concepts for one mTRABAJADOR in one mPERIODO. Each method reads
' the inputs Cap1 to Cap3 (and sometimes Capturado) of an item keyed by code in mCONCEPTOS, and
' writes that item's Total, Exento and Gravado back into the same collection; nothing useful is
' returned. Most methods also add their Total, or only its taxed part, into the shared items PGR1,
' PGR2 or PERC with +=, so running a method twice without resetting those items adds the amount
' twice. Items 30 and 31 cap their exempt part at UMA_Diario or SalarioMinimoDf times a day count
' from gPARAMS02, and 30 also subtracts the yearly exempt already held in mANUALES. Items 40 and
' 41 need items DIASO, DVIG, DVAC, DPXP, 01, 02P and 05 to be computed first, because they read
' those Totals.
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC_CV : Implements I_FORMULARIO

    ''' <summary>
    ''' Only when Capturado is set is Total recomputed: if Cap1 and Cap2 are both nonzero, Total is
    ''' Cap1 times SueldoDiario times Cap2 percent, e.g. Cap1 6, SueldoDiario 300, Cap2 25 gives 6 *
    ''' 300 * 0.25 = 450; otherwise a nonzero Cap3 is taken as the amount. If neither case applies,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*****************************************************************************
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0.0# AndAlso .Item("21A").Cap2 <> 0.0# Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0.0# Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' Runs whether or not Capturado is set, so a Total placed on the item before this
                ' call is still counted in PGR1.
                .Item("PGR1").Total += .Item("21A").Total
                ' With Exento forced to zero, Gravado always equals Total.
                .Item("21A").Exento = 0.0#
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes Total, e.g. Cap1 0, Cap2 500, Cap3 200 gives
    ''' 500. If all three are zero, Total is left as it was and that value is still added to PGR1
    ''' below.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0.0#
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_22_PREMIOxPRODUCTIVIDAD_, applied to item 23, with Total added
    ''' to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0.0# Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0.0# Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0.0# Then
                    .Item("23").Total = .Item("23").Cap3
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0.0#
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2, Cap3 for item 24; the whole Total goes to PGR1 and
    ''' to Gravado.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0.0#
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item 24A, accumulating into PGR1 with no exempt part.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0.0# Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0.0# Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0.0# Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0.0#
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item 27; Total is added to PGR1 and is entirely Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0.0# Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0.0# Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0.0# Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0.0#
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes only from Cap1 and only when Capturado is set. Unlike the surrounding methods,
    ''' nothing is added to PGR1 here; the item is only split into Exento zero and Gravado equal to
    ''' Total.
    ''' </summary>
    Public Function p_28_Remuneracion_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("28").Exento = 0.0#
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_Remuneracion_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item 29, with Total added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Takes an extra collection, mANUALES, whose EX30 item holds the exempt amount already
    ''' accumulated in the year. When Capturado is set, Cap1 is read as a count multiplied by
    ''' SueldoDiario, a nonzero Cap2 is taken as the amount itself, and otherwise Total is zero.
    ''' When not captured, Total is always Cap1 times SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements LORVAVEX.ESPIRIT.CALCULO.I_FORMULARIO.p_30_AGUINALDO_
        Try
            If mCONCEPTOS.Item("30").Capturado Then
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
            '*****************************************************************************
            Dim Exe_30 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0#, gPARAMS02.SalarioMinimoDf * 30.0#)
            ' The cap is 30 times UMA_Diario when Exento_UMA is set, else 30 times
            ' SalarioMinimoDf. If the yearly EX30 accumulation matches the cap when both are
            ' turned to text, nothing is left to exempt; otherwise the yearly amount is
            ' subtracted, e.g. UMA_Diario 100 gives 3000, minus 1200 already accumulated leaves
            ' 1800.
            If CStr(Exe_30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                Exe_30 = 0.0#
            Else
                Exe_30 -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An accumulation larger than the cap would make the remainder negative, so it is
            ' floored at zero.
            Exe_30 = IIf(Exe_30 <= 0, 0, Exe_30)
            '*****************************************************************************
            If mCONCEPTOS.Item("30").Total > Exe_30 Then
                ' Total above the remaining cap: EX30 and Exento take the cap and only the excess
                ' reaches PGR2, e.g. Total 5000 with 1800 left gives Exento 1800, Gravado 3200 and
                ' PGR2 += 3200.
                mCONCEPTOS.Item("EX30").Total = Exe_30
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - (mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = Exe_30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Total within the remaining cap is exempt in full, so PGR2 grows by zero and
                ' Gravado is zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - (mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is picked by the first-nonzero rule; the exempt cap is 15 times UMA_Diario or
    ''' SalarioMinimoDf, chosen by Exento_UMA, and unlike item 30 nothing already exempted in the
    ''' year is subtracted.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0.0# Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0.0# Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0.0# Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                '*******************************************************
                Dim Exe_31 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15.0#, gPARAMS02.SalarioMinimoDf * 15.0#)
                '*******************************************************
                If .Item("31").Total > Exe_31 Then
                    ' For example, UMA_Diario 100 gives a cap of 1500; a Total of 4000 makes EX31
                    ' and Exento 1500, Gravado 2500, and adds 2500 to PGR2.
                    .Item("EX31").Total = Exe_31
                    .Item("PGR2").Total += .Item("31").Total - (.Item("EX31").Total)
                    .Item("31").Exento = Exe_31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' When Total does not exceed the cap, the whole amount is exempt and PGR2
                    ' receives zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - (.Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
                '*******************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero rule for item 31A, with the whole Total added to PGR1 and treated as
    ''' taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0.0# Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0.0# Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0.0# Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item 31B; Total goes to PGR1 and to Gravado.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0.0# Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0.0# Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0.0# Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0.0#
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is set from Cap1 only when Capturado is set, yet PGR1 always receives the item's
    ''' current Total.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0.0#
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only sets Total from Cap1 when captured; Exento, Gravado and the accumulators are not
    ''' touched for item 32B.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Precedence is: a captured Cap1 wins, then any absence in the cut dates sets Total to zero,
    ''' and only otherwise is the amount computed from gPARAMS02 by TipoTrabajador.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim Exe_Puntualidad As Double
                ' Absence count from fnGetFaltasPremioPuntualidadAsistencia40 for the worker's
                ' Clave between the period's FechaCorteInicial and FechaCorteFinal.
                Dim faltas As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                ' Base pay for the DIASO days, subtracted below so that only the amount of items
                ' 01, 02P and 05 beyond it is multiplied by the rate.
                Dim SueldoBase As Double = mTRABAJADOR.SueldoDiario * .Item("DIASO").Total

                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                ElseIf faltas > 0 Then
                    .Item("40").Total = 0.0#
                Else
                    Exe_Puntualidad = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' TipoTrabajador is trimmed before comparing, so padded codes such as "SA "
                    ' still match the SA/SB branch.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0.0# Then
                            ' A fixed PremioPuntualidadSc is spread over the period's days and
                            ' paid for DVIG + DVAC + DPXP days, e.g. 150 over 15 days for 14 days
                            ' gives 140. Double division, so a Dias of zero yields Infinity or NaN
                            ' rather than an exception.
                            .Item("40").Total = (gPARAMS02.PremioPuntualidadSc / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0.0# Then
                            ' Example: 01 4500, 02P 300, 05 200 and SueldoBase 4500 leave 500,
                            ' which is multiplied by PremioPuntualidadSp.
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - SueldoBase) * gPARAMS02.PremioPuntualidadSp
                        Else
                            .Item("40").Total = 0.0
                        End If
                    Else
                        ' For other types the Cc and Cp rates apply the same way; if both are
                        ' zero, Total keeps its prior value, whereas the SA/SB branch sets it to
                        ' zero.
                        If gPARAMS02.PremioPuntualidadCc <> 0.0# Then
                            .Item("40").Total = (gPARAMS02.PremioPuntualidadCc / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0.0# Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - SueldoBase) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If
                End If
                ' Item 40 is fully taxed and, unlike most items here, not added to PGR1.
                .Item("40").Exento = 0.0#
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same precedence as p_40_PREMIO_PUNTUALIDAD_, but the absence count also includes the DINCAP
    ''' Total, and captured amounts are added to both PGR1 and PERC.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim Exe_Asistencia As Double
                Dim faltas As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                faltas += .Item("DINCAP").Total
                Dim DiasPeriodoMes As Integer
                Dim SueldoBase As Double = mTRABAJADOR.SueldoDiario * .Item("DIASO").Total
                DiasPeriodoMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Capturado alone is enough to use Cap1, so a captured item with Cap1 zero gets
                ' Total zero even when Cap2 or Cap3 is set.
                If .Item("41").Cap1 <> 0.0# Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ' Cap2 and Cap3 are used only when Cap1 is zero and Capturado is not set.
                ElseIf .Item("41").Cap2 <> 0.0# Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap3 <> 0.0# Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf faltas >= 1 Then
                    .Item("41").Total = 0.0#
                Else
                    Exe_Asistencia = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        ' For SA/SB, PremioAsistenciaSc is prorated by DVIG + DVAC + DPXP days
                        ' over mPERIODO.Dias, as in item 40; otherwise the surplus over SueldoBase
                        ' times PremioAsistenciaSp applies.
                        If gPARAMS02.PremioAsistenciaSc <> 0.0# Then
                            .Item("41").Total = (gPARAMS02.PremioAsistenciaSc / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp <> 0.0# Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - SueldoBase) * gPARAMS02.PremioAsistenciaSp
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaCc <> 0.0# Then
                            ' For other types PremioAsistenciaCc is paid as a flat amount, without
                            ' proration by days.
                            .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                        ElseIf gPARAMS02.PremioAsistenciaCp <> 0.0# Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - SueldoBase) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If
                    ' In the computed branch the Total is split but not added to PGR1 or PERC,
                    ' unlike the captured branches above.
                    .Item("41").Exento = 0.0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

End Class
