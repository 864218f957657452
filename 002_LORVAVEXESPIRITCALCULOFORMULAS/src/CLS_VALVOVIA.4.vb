' Computes the amounts of individual concept entries in a keyed concept collection, where each
' entry carries captured inputs (Cap1 to Cap3, Capturado) and outputs (Total, Exento, Gravado).
' Each method picks a Total, either from the first non-zero captured value or from a formula over
' other entries' totals, the worker's daily wage or the value of GetSalarioMinimo_. It then splits
' that Total into an exempt part and a taxed part. Several methods also add into the shared
' entries PGR1, PGR2 and PGR3, or set EX30 and EX31, so results depend on the order and number of
' calls within one calculation. The methods whose keys end in R write only their own entry. Every
' method catches any exception, shows it in a message box and returns, so writes made before the
' failure stay in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.Consultas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "P_23_R_COMPENCACION_F_"
    ''' <summary>
    ''' Takes Cap1 as the total when it is non-zero; otherwise prorates Cap2 by DNOMR.Total over 30.
    ''' For example, Cap2 3000 and DNOMR 15 give 3000 / 30 * 15 = 1500. When Cap1 and Cap2 are both
    ''' zero, Total keeps whatever it already held. The whole amount is taxed.
    ''' </summary>
    Public Function p_23_R_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23R").Cap1 <> 0 Then
                    .Item("23R").Total = .Item("23R").Cap1
                ElseIf .Item("23R").Cap2 <> 0 Then
                    .Item("23R").Total = (.Item("23R").Cap2 / 30) * .Item("DNOMR").Total
                End If

                .Item("23R").Exento = 0
                .Item("23R").Gravado = .Item("23R").Total - .Item("23R").Exento

            End With

        Catch ex As Exception
            ' The error is only displayed and the caller gets no signal, so any field already
            ' written in the With block keeps its new value.
            MessageBox.Show("p_23_R_COMPENSACION_F_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_24_FONDO_FIJO_"
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the total, checked in that order. If all
    ''' three are zero, the previous Total is left untouched and is still added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' The += accumulates: PGR1 is not reset here, so calling this method twice in one
                ' pass counts entry 24 twice.
                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_24_R_FONDO_FIJO_"
    ''' <summary>
    ''' Follows the same Cap1, Cap2, Cap3 priority as p_24_FONDO_FIJO_ on entry 24R, but adds
    ''' nothing to PGR1. Its whole total is taxed.
    ''' </summary>
    Public Function p_24_R_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24R").Cap1 <> 0 Then
                    .Item("24R").Total = .Item("24R").Cap1
                ElseIf .Item("24R").Cap2 <> 0 Then
                    .Item("24R").Total = .Item("24R").Cap2
                ElseIf .Item("24R").Cap3 <> 0 Then
                    .Item("24R").Total = .Item("24R").Cap3
                End If
                .Item("24R").Exento = 0
                .Item("24R").Gravado = .Item("24R").Total - .Item("24R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_R_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_25_INCENTIVO_"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the total of entry 25, adds it to PGR1
    ''' and marks all of it as taxed. When all three are zero, the stale Total is what gets added.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_25_R_INCENTIVO_"
    ''' <summary>
    ''' Is the 25R counterpart of p_25_INCENTIVO_, with the same capture priority and a fully taxed
    ''' result, and it does not touch PGR1.
    ''' </summary>
    Public Function p_25_R_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25R").Cap1 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap1
                ElseIf .Item("25R").Cap2 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap2
                ElseIf .Item("25R").Cap3 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap3
                End If
                .Item("25R").Exento = 0
                .Item("25R").Gravado = .Item("25R").Total - .Item("25R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_R_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_27_AYUDA_RENTA_"
    ''' <summary>
    ''' Entry 27 uses only Cap1, and only when Capturado is set. The resulting total, possibly 0, is
    ''' added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                ' Resetting to 0 first means an uncaptured entry contributes nothing, instead of a
                ' total left over from an earlier call as in the Cap-chain methods.
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_27_R_AYUDA_RENTA_"
    ''' <summary>
    ''' Mirrors p_27_AYUDA_RENTA_ on 27R: reset to 0, take Cap1 when captured, tax it all, and leave
    ''' PGR1 alone.
    ''' </summary>
    Public Function p_27_R_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO

                .Item("27R").Total = 0
                If .Item("27R").Capturado Then
                    .Item("27R").Total = .Item("27R").Cap1
                End If

                .Item("27R").Exento = 0
                .Item("27R").Gravado = .Item("27R").Total - .Item("27R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_R_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_27B_AYUDA_RENTA_"
    ''' <summary>
    ''' Follows the same reset-then-Cap1 rule as entry 27, here for 27B, adding the result to PGR1
    ''' and marking it fully taxed.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                .Item("27B").Total = 0
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles 27BR like 27B, but nothing is added to PGR1.
    ''' </summary>
    Public Function p_27B_R_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO

                .Item("27BR").Total = 0
                If .Item("27BR").Capturado Then
                    .Item("27BR").Total = .Item("27BR").Cap1
                End If

                .Item("27BR").Exento = 0
                .Item("27BR").Gravado = .Item("27BR").Total - .Item("27BR").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_28_INTERESES_"
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 sets the total of entry 28, which is added to PGR1
    ''' and fully taxed. All zeros leave the prior Total in place.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_29_OTRAS_PERCEPCIONES_"
    ''' <summary>
    ''' A captured Cap1 overrides the computed amount; otherwise the total is a base rate times the
    ''' non-negative difference of DVIG and DAUS. Unlike most concepts here, the whole amount is
    ''' exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim BAS As Double
            Dim DIF As Double
            With mCONCEPTOS
                BAS = 45
                ' A category whose first character is S halves the base rate to 22.5. DVIG 15 and
                ' DAUS 3 then give 22.5 * 12 = 270, compared with 45 * 12 = 540 otherwise.
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    BAS = BAS / 2
                End If
                DIF = .Item("DVIG").Total - .Item("DAUS").Total
                ' Clamping keeps the total from going negative when DAUS exceeds DVIG.
                DIF = IIf(DIF < 0, 0, DIF)
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    .Item("29").Total = BAS * DIF
                End If
                .Item("29").Exento = .Item("29").Total
                .Item("29").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_29_R_OTRAS_PERCEPCIONES_"
    ''' <summary>
    ''' Computes like p_29_OTRAS_PERCEPCIONES_ from DVIGR and DAUSR, but always with the full rate
    ''' of 45 and with no check on the period category. The result is fully exempt.
    ''' </summary>
    Public Function p_29_R_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim DIF As Double
            With mCONCEPTOS
                DIF = .Item("DVIGR").Total - .Item("DAUSR").Total
                DIF = IIf(DIF < 0, 0, DIF)
                If mCONCEPTOS.Item("29R").Capturado Then
                    mCONCEPTOS.Item("29R").Total = mCONCEPTOS.Item("29R").Cap1
                Else
                    mCONCEPTOS.Item("29R").Total = 45 * DIF
                End If
                .Item("29R").Exento = .Item("29R").Total
                .Item("29R").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_R_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_30_AGUINALDO_"
    ''' <summary>
    ''' Derives the total of entry 30, then caps its exempt share by 30 times GetSalarioMinimo_,
    ''' less what EX30 has already accumulated in mANUALES for the year. The exempt share goes to
    ''' EX30, and the taxed excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLIMITE As Double
            With mCONCEPTOS
                ' When captured, a non-zero Cap1 is multiplied by SueldoDiario, otherwise a
                ' non-zero Cap2 is used as the amount, otherwise the total is 0. When not
                ' captured, Cap1 times SueldoDiario is used regardless.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' For example, a GetSalarioMinimo_ result of 100 gives 3000. With 1000 already
                ' accumulated in the annual EX30, the remaining limit is 2000, and it is clamped
                ' to 0 if the annual amount exceeds the limit.
                mLIMITE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mLIMITE -= mANUALES.Item("EX30").AcumuladoAnual
                mLIMITE = IIf(mLIMITE < 0, 0, mLIMITE)
                ' Continuing the example, a total of 2500 exceeds 2000, so EX30 and Exento become
                ' 2000 and Gravado and the PGR2 increase are 500. In the else branch, PGR2
                ' receives 0.
                If .Item("30").Total > mLIMITE Then
                    .Item("EX30").Total = mLIMITE
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mLIMITE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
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
#End Region

#Region "P_30_R_AGUINALDO_"
    ''' <summary>
    ''' Has the same total rules as p_30_AGUINALDO_ on 30R, but its exempt cap is 30 times
    ''' GetSalarioMinimo_ with no annual deduction. It writes only Exento and Gravado on 30R,
    ''' without touching EX30 or PGR2.
    ''' </summary>
    Public Overridable Function p_30_R_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLIMITE As Double
            With mCONCEPTOS
                If .Item("30R").Capturado Then
                    If .Item("30R").Cap1 <> 0 Then
                        .Item("30R").Total = .Item("30R").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30R").Cap2 <> 0 Then
                        .Item("30R").Total = .Item("30R").Cap2
                    Else
                        .Item("30R").Total = 0
                    End If
                Else
                    ' When 30R is not captured and its Cap1 is zero, Cap1 is copied from entry 30,
                    ' so later reads of 30R.Cap1 see the copied value. Both conditions are
                    ' evaluated because And does not short-circuit.
                    If .Item("30").Cap1 <> 0 And .Item("30R").Cap1 = 0 Then
                        .Item("30R").Cap1 = .Item("30").Cap1
                    End If
                    .Item("30R").Total = .Item("30R").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' For example, 100 from GetSalarioMinimo_ gives a cap of 3000. A total of 3500
                ' then splits into 3000 exempt and 500 taxed.
                mLIMITE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mLIMITE = IIf(mLIMITE < 0, 0, mLIMITE)
                If .Item("30R").Total > mLIMITE Then
                    .Item("30R").Exento = mLIMITE
                    .Item("30R").Gravado = .Item("30R").Total - .Item("30R").Exento
                Else
                    .Item("30R").Exento = .Item("30R").Total
                    .Item("30R").Gravado = .Item("30R").Total - .Item("30R").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_R_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_31_PTU_PAGO_"
    ''' <summary>
    ''' When entry 31 is captured, the first non-zero of Cap1, Cap2 and Cap3 sets the total, or 0 if
    ''' none is. When it is not captured, the existing Total is kept as computed elsewhere.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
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
                Dim mLIMITE As Double
                ' The exempt cap is 15 times GetSalarioMinimo_, for example 1500 when that returns
                ' 100. A total of 2000 then yields EX31 and Exento of 1500, with 500 taxed and
                ' added to PGR3.
                mLIMITE = GetSalarioMinimo_(mTRAB, mPER) * 15
                If .Item("31").Total > mLIMITE Then
                    .Item("EX31").Total = mLIMITE
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mLIMITE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_31_R_PTU_PAGO_"
    ''' <summary>
    ''' Handles 31R like entry 31: the same capture priority and the same 15-times cap. It writes
    ''' only Exento and Gravado, without setting EX31 or adding to PGR3.
    ''' </summary>
    Public Function p_31_R_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("31R").Capturado Then
                    If .Item("31R").Cap1 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap1
                    ElseIf .Item("31R").Cap2 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap2
                    ElseIf .Item("31R").Cap3 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap3
                    Else
                        .Item("31R").Total = 0
                    End If
                End If
                Dim mLIMITE As Double
                mLIMITE = GetSalarioMinimo_(mTRAB, mPER) * 15
                If .Item("31R").Total > mLIMITE Then
                    .Item("31R").Exento = mLIMITE
                    .Item("31R").Gravado = .Item("31R").Total - .Item("31R").Exento
                Else
                    .Item("31R").Exento = .Item("31R").Total
                    .Item("31R").Gravado = .Item("31R").Total - .Item("31R").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_R_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_31A_COMPENSACION_PTU_"
    ''' <summary>
    ''' When captured, a non-zero Cap3 is taken as the amount, otherwise Cap1 * Cap2 is used. For
    ''' example, Cap1 10 and Cap2 200 give 2000. An uncaptured entry keeps its prior total. The
    ''' total is added to PGR2 and fully taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = (.Item("31A").Cap1 * .Item("31A").Cap2)
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_32B_GRATIF_RETIRO_"
    ''' <summary>
    ''' When captured, Cap1 takes priority, then Cap2, and 0 is used if both are zero. The total is
    ''' added to PGR2 and counted as fully taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_32B_R_GRATIF_RETIRO_"
    ''' <summary>
    ''' Handles 32BR with the same Cap1-then-Cap2 rule as 32B, fully taxed and without adding to
    ''' PGR2.
    ''' </summary>
    Public Function p_32B_R_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32BR").Capturado Then
                    If mCONCEPTOS.Item("32BR").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32BR").Total = mCONCEPTOS.Item("32BR").Cap1
                    ElseIf mCONCEPTOS.Item("32BR").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32BR").Total = mCONCEPTOS.Item("32BR").Cap2
                    Else
                        mCONCEPTOS.Item("32BR").Total = 0
                    End If
                End If
                mCONCEPTOS.Item("32BR").Exento = 0
                mCONCEPTOS.Item("32BR").Gravado = mCONCEPTOS.Item("32BR").Total - mCONCEPTOS.Item("32BR").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_R_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_39_AYUDA_ALIMENTOS_"
    ''' <summary>
    ''' Sets entry 39 from a remainder amount REMA minus the net of PERC and DEDU, clamped between a
    ''' floor and a ceiling. PERC and DEDU are read as they stand at call time. A captured Cap1
    ''' overrides the whole computation, and the result is always fully exempt.
    ''' </summary>
    Public Function p_39_AYUDA_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIF As Double
            Dim [REM] As Double
            Dim MAX As Double
            Dim LIM As Double
            Dim MIN As Double
            Dim dtb As DataTable
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                .Item("39").Total = 0
                ' The ceiling is SalarioMinimoZona multiplied by 63 (0.6 * 7 * 15); a zone value
                ' of 100 gives 6300.
                MAX = gPARAMS02.SalarioMinimoZona * 0.6 * 7 * 15
                LIM = 6167.76
                MIN = 250
                ' A category starting with S halves the threshold to 3083.88 and the floor to 125.
                ' The ceiling is not halved.
                If Mid(mPER.Categoria.Trim, 1, 1) = "S" Then
                    LIM = LIM / 2
                    MIN = MIN / 2
                End If
                If .Item("39").Capturado Then
                    .Item("39").Total = .Item("39").Cap1
                Else
                    If .Item("REMA").Capturado Then
                        .Item("REMA").Total = .Item("REMA").Cap1
                    Else
                        ' When REMA is not captured, its value is read from the first row's
                        ' REMANENTE column. With no table or no rows, DIF stays at its default 0,
                        ' which is stored into REMA.Cap1.
                        dtb = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "T")
                        If Not dtb Is Nothing AndAlso dtb.Rows.Count > 0 Then
                            DIF = CType(dtb.Rows(0).Item("REMANENTE"), Double)
                        End If
                        .Item("REMA").Cap1 = DIF
                        .Item("REMA").Total = .Item("REMA").Cap1
                    End If
                    ' Below the threshold: REMA 3000, PERC 2500 and DEDU 500 give a net of 2000,
                    ' so 3000 - 2000 = 1000, which lies within 250 and 6300 and is kept. Results
                    ' below the floor, including negative ones, are raised to the floor.
                    If .Item("REMA").Cap1 < LIM Then
                        [REM] = .Item("PERC").Total - .Item("DEDU").Total
                        [REM] = .Item("REMA").Cap1 - [REM]
                        [REM] = IIf([REM] < MIN, MIN, [REM])
                        [REM] = IIf([REM] > MAX, MAX, [REM])
                        .Item("39").Total = [REM]
                    Else
                        ' At or above the threshold, the threshold itself replaces REMA: a net of
                        ' 5000 gives 6167.76 - 5000 = 1167.76. Here only a negative result is
                        ' raised to the floor, so a value between 0 and the floor passes through
                        ' unchanged.
                        [REM] = .Item("PERC").Total - .Item("DEDU").Total
                        [REM] = LIM - [REM]
                        [REM] = IIf([REM] < 0, MIN, [REM])
                        [REM] = IIf([REM] > MAX, MAX, [REM])
                        .Item("39").Total = [REM]
                        ' In this branch alone, the amount drops to 0 when DVIG minus DAUS is zero
                        ' or negative.
                        If (.Item("DVIG").Total - .Item("DAUS").Total) <= 0 Then
                            .Item("39").Total = 0
                        End If
                    End If
                End If
                ' REMA.Cap3 = REMA.Total - (PERC - DEDU), the same net pay used above. Example:
                ' 3000 - 2500 + 500 = 1000. This also runs
                ' when 39 is captured, using whatever REMA.Total already holds.
                .Item("REMA").Cap3 = .Item("REMA").Total _
                                    - .Item("PERC").Total _
                                    + .Item("DEDU").Total
                ' Entry 39 is always fully exempt, whether captured or computed.
                .Item("39").Exento = .Item("39").Total
                .Item("39").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_39_AYUDA_ALIMENTOS_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
