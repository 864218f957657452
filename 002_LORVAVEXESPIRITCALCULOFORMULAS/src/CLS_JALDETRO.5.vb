' Computes one worker's pay concepts inside the shared concept collection. Each function takes
' captured values (Capturado, Cap1 to Cap3), or attendance day counts and rates from gPARAMS02,
' and writes that concept's Total, Exento and Gravado. Most functions also add their Total, or its
' taxed part, to the running accumulators PGR1, PGR2 or PGR3, and the savings fund adds its exempt
' amount to EXEN. Because these are additions, each function must run once per calculation, or its
' amount is counted twice. The day-based premiums and the savings fund read entries such as DVIG,
' DIASF and DNOM, so those must already hold this period's values. Each function catches its own
' exceptions and shows them in a message box, and any fields written before the failure stay in
' the collection.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Espirit.Constantes.Conceptos
Imports Espirit.Constantes

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

#Region "23: Seguro de Vida"
    '**************************************************************************************************
    ' AGREGADO *************************************************************************************
    Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS _
     As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Cap1 becomes the Total of 23A only when Capturado is set. Otherwise Total keeps the
        ' value the collection already holds, and that value is still added to PGR1 and taxed in
        ' full.
        Try
            With mCONCEPTOS
                '-------------------------------------------------------------------------------------------------------------------------
                '  23A: Seguro de Vida Ejecutivo
                '-------------------------------------------------------------------------------------------------------------------------
                If .Item("23A").Capturado = True Then .Item("23A").Total = .Item("23A").Cap1
                .Item("PGR1").Total += .Item("23A").Total
                .Item("23A").Exento = 0
                ' Exento is forced to zero, so Gravado always equals Total; for example, a
                ' captured 1500 gives Gravado 1500.
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            ' The exception is not rethrown, so the caller carries on with whatever fields were
            ' written before the failure.
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function
#End Region

#Region "24, 25, 27, 28, 29, 31A, 32B, 40A, 41, 42A: Captura"
    '**************************************************************************************************
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
     CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        '  24: Fondo Fijo
        '-------------------------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS

                ' Captures are tried in the order Cap1, Cap2, Cap3, and the first non-zero one
                ' wins: Cap1 0, Cap2 800 and Cap3 500 give a Total of 800. Capturado is not
                ' checked here, and when all three are zero Total is left as it was rather than
                ' cleared.
                If .Item("24").Cap1 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("24").Total = .Item("24").Cap1

                ElseIf .Item("24").Cap2 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("24").Total = .Item("24").Cap2

                ElseIf .Item("24").Cap3 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("24").Total = .Item("24").Cap3

                End If
                '-------------------------------------------------------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("24").Total

                ' Concept 24 is always fully taxed, so the amount added to PGR1 and Gravado are
                ' the same number.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************************************************
    Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
      CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 25 is not captured nothing is touched: Total, Exento, Gravado and PGR1 stay
                ' as they were.
                If .Item("25").Capturado = True Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    '  25: Vacaciones No Disponibles
                    '-------------------------------------------------------------------------------------------------------------------------
                    If .Item("25").Cap1 <> 0 Then
                        '-------------------------------------------------------------------------------------------------------------------------
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario

                    ' Cap1 is multiplied by the worker's SueldoDiario, so Cap1 3 with SueldoDiario
                    ' 250 gives 750. Cap2 is taken as a plain amount only when Cap1 is zero, and
                    ' when both are zero the existing Total is kept.
                    ElseIf .Item("25").Cap2 <> 0 Then
                        '-------------------------------------------------------------------------------------------------------------------------
                        .Item("25").Total = .Item("25").Cap2

                    End If
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("PGR1").Total += .Item("25").Total

                    ' Only a captured 25 reaches this split; it is fully taxed.
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try
    End Function
    '**********************************************************
    Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
   CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-------------------------------------------------------------------------------------------------------------------------
        '  26: Rembolso de Responsabilidad 
        '-------------------------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' Total is not reset first, so an uncaptured 26 keeps its earlier Total and is
                ' still split below.
                If .Item("26").Capturado = True Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                ' The whole amount of 26 is exempt and nothing is added to any PGR accumulator,
                ' unlike the captured concepts around it.
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
    CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        '  27: AYUDA RENTA
        '-------------------------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                With mPERIODO
                End With

                ' Resetting Total before the capture check makes an uncaptured 27 end at zero,
                ' whereas 26 keeps its previous Total.
                .Item("27").Total = 0

                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If

                ' Like 26, concept 27 is fully exempt and is not added to any accumulator.
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
       CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '-------------------------------------------------------------------------------------------------------------------------
                '  28: Intereses
                '-------------------------------------------------------------------------------------------------------------------------
                If .Item("28").Cap1 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("28").Total = .Item("28").Cap1

                ElseIf .Item("28").Cap2 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("28").Total = .Item("28").Cap2

                ElseIf .Item("28").Cap3 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("28").Total = .Item("28").Cap3

                End If
                '-------------------------------------------------------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("28").Total

                ' Interest under 28 is fully taxed: Gravado equals Total.
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    '**************************************************************************************************
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
      CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        '  29: Otras Percepciones
        '-------------------------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' Uses the same first-non-zero priority as 24; for example, Cap1 0, Cap2 0, Cap3
                ' 120 gives 120.
                If .Item("29").Cap1 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("29").Total = .Item("29").Cap1

                ElseIf .Item("29").Cap2 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("29").Total = .Item("29").Cap2

                ElseIf .Item("29").Cap3 <> 0 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("29").Total = .Item("29").Cap3

                End If
                '-------------------------------------------------------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("29").Total

                ' Fully taxed, like the other concepts added to PGR1.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************************************************
    Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
   CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' 29A takes Cap1 only when captured; otherwise its existing Total is added to PGR1 and
            ' taxed in full.
            With mCONCEPTOS
                '-------------------------------------------------------------------------------------------------------------------------
                '  29A: Diferencia de Salario---Sustituido por Prima Dominical---02/01/2003
                '       Prima Dominical
                '-------------------------------------------------------------------------------------------------------------------------
                If .Item("29A").Capturado = True Then .Item("29A").Total = .Item("29A").Cap1

                .Item("PGR1").Total += .Item("29A").Total

                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "30, 31"

    ''' <summary>
    ''' Total for 30 comes from a capture or from days times SueldoDiario. An exempt room of thirty
    ''' times UMA_Diario, less the exempt amount already accumulated for the year under EX30 in
    ''' mANUALES, then splits it into exempt and taxed parts. Being Overridable, a derived class can
    ''' replace this whole calculation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim uma As Double

            ' When 30 is captured, Cap2 is a direct amount and wins over Cap1. A non-zero Cap1 is
            ' multiplied by SueldoDiario, and both zero give 0. When 30 is not captured, Cap1
            ' times SueldoDiario is used anyway, so an empty Cap1 gives 0.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Example: UMA_Diario 100 gives 3000. With 1000 already accumulated in EX30, the
            ' remaining exempt room becomes 2000.
            uma = gPARAMS02.UMA_Diario * 30

            ' The test compares the string forms of the two Doubles, so the room is set to zero
            ' only when both print the same. Otherwise the accumulated amount is subtracted, and
            ' the result can go negative.
            If CStr(uma) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                uma = 0
            Else
                uma -= mANUALES("EX30").AcumuladoAnual
            End If

            ' A zero or negative room is replaced by 0.01, so once the yearly room is used up
            ' Exento is 0.01 rather than zero and the rest is taxed. A Total of 0 still takes the
            ' second branch and stays fully exempt at 0.
            uma = IIf(uma <= 0, 0.01, uma)

            ' Continuing the example, a Total of 2500 exceeds 2000: EX30 and Exento get 2000,
            ' Gravado gets 500, and 500 is added to PGR2. A Total at or below the room is fully
            ' exempt and adds nothing to PGR2.
            If mCONCEPTOS.Item("30").Total > uma Then
                mCONCEPTOS.Item("EX30").Total = uma
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = uma
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
      CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO31 As CLS_CONCEPTO
            '****************************************************************************************************
            '****************************************************************************************************
            With mCONCEPTOS
                ' When 31 is captured, the first non-zero of Cap1, Cap2 and Cap3 becomes Total,
                ' and all zero gives 0. When 31 is not captured, Total keeps its existing value
                ' and is still split below.
                If .Item("31").Capturado Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                        'EXENTO --> PARTIR DE LA UMA 15

                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2

                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3

                    Else
                        .Item("31").Total = 0

                    End If
                End If
            End With
            Dim uma15 As Double

            ' The exempt ceiling here is fifteen times UMA_Diario and takes no yearly accumulation
            ' into account; UMA_Diario 100 gives 1500.
            uma15 = gPARAMS02.UMA_Diario * 15

            With mCONCEPTOS
                ' A Total of 2000 against 1500 puts 1500 into EX31 and Exento and 500 into
                ' Gravado. The taxed 500 is added to the Total of mCONCEPTO31, taken from PGR3. A
                ' Total at or below the ceiling is fully exempt and adds zero.
                If .Item("31").Total > uma15 Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("EX31").Total = uma15
                    mCONCEPTO31 = .Item("PGR3")
                    mCONCEPTO31.Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = uma15
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else
                    '-------------------------------------------------------------------------------------------------------------------------
                    .Item("EX31").Total = .Item("31").Total
                    mCONCEPTO31 = .Item("PGR3")
                    mCONCEPTO31.Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "31A"
    '**************************************************************************************************
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
     CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 31A is captured, a non-zero Cap3 is used as a direct amount. Otherwise
                ' Total is Cap1 times Cap2, so 10 and 150 give 1500, and a zero in either gives 0.
                ' An uncaptured 31A keeps its Total.
                If .Item("31A").Capturado Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    '  31A: Compensacion de PTU
                    '-------------------------------------------------------------------------------------------------------------------------
                    If .Item("31A").Cap3 <> 0 Then
                        '-------------------------------------------------------------------------------------------------------------------------
                        .Item("31A").Total = .Item("31A").Cap3

                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2

                    End If
                End If
                '-------------------------------------------------------------------------------------------------------------------------
                .Item("PGR2").Total += .Item("31A").Total

                ' 31A is fully taxed here, and its Total goes to PGR2.
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    '
    Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
       CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Writes the same 31A entry as p_31A_COMPENSACION_PTU_, but takes only Cap1 as the amount
        ' and adds it to PGR1 instead of PGR2.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32B***********************************************************"
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
    CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' For 32B the first non-zero of Cap1 and Cap2 wins, and both zero give 0. An
                ' uncaptured 32B keeps its existing Total, which is still added to PGR2.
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

                ' 32B is fully taxed: Gravado equals Total.
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Punctuality premium 40. A captured Cap1 is taken as is; otherwise payable days are
    ''' multiplied by UMA_Diario and by a rate chosen from the worker's category. This function adds
    ''' nothing to any PGR accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
     CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim dias As Double
            Dim diasSDI As Double
            Dim Factor_UMA As Double = 1
            Dim Factor_UMA_DIA As Double = gPARAMS02.UMA_Diario
            Dim c40 As CLS_CONCEPTO = mCONCEPTOS.Item("40")
            Dim PREMIO_PUNT As Double
            Dim pago_prima As Double


            ' CategoriaFactor equal to C after trimming selects PremioPuntualidadCp; any other
            ' value, including an empty one, selects PremioPuntualidadSp. A CategoriaFactor of
            ' Nothing throws on Trim, and the Catch below handles it.
            If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                PREMIO_PUNT = gPARAMS02.PremioPuntualidadCp
            Else
                PREMIO_PUNT = gPARAMS02.PremioPuntualidadSp
            End If

            If c40.Capturado Then

                c40.Total = c40.Cap1

            Else
                ' Days start as the sum of DVIG, DVAC, DPEND, DIASC and SEPD, and each
                ' absence-type count below is then subtracted from it.
                dias = mCONCEPTOS.Item("DVIG").Total _
            + mCONCEPTOS.Item("DVAC").Total _
            + mCONCEPTOS.Item("DPEND").Total _
            + mCONCEPTOS.Item("DIASC").Total _
            + mCONCEPTOS.Item("SEPD").Total

                dias -= mCONCEPTOS.Item("DINCAP").Total
                dias -= mCONCEPTOS.Item("DIASF").Total
                dias -= mCONCEPTOS.Item("DIASJ").Total
                dias -= mCONCEPTOS.Item("DIASM").Total
                dias -= mCONCEPTOS.Item("DIAST").Total
                dias -= mCONCEPTOS.Item("DIASP").Total
                dias -= mCONCEPTOS.Item("DIASR").Total
                dias -= mCONCEPTOS.Item("DIASS").Total
                dias -= mCONCEPTOS.Item("DIASX").Total

                ' The floor at zero keeps large deductions from producing a negative premium.
                ' Example: 15 days less 2 in DIASF leaves 13; with UMA_Diario 100 and a rate of
                ' 0.1, the premium is 13 × 100 × 0.1 = 130.
                If dias < 0 Then dias = 0

                diasSDI = Factor_UMA_DIA * dias
                pago_prima = diasSDI * PREMIO_PUNT

                c40.Total = pago_prima

            End If

            ' Both the captured and the computed premium are fully taxed.
            c40.Exento = 0
            c40.Gravado = c40.Total - c40.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

#Region "40'40A"
    '**************************************************************************************************
    Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
    CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' 40A takes Cap1 only when captured; otherwise its existing Total is added to PGR1.
            ' Either way it is fully taxed.
            With mCONCEPTOS
                '----------------------------------------------------------------------------------------
                If .Item("40A").Capturado = True Then .Item("40A").Total = .Item("40A").Cap1
                .Item("PGR1").Total += .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "41"
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
    CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dias As Double

        Try
            Dim Factor_UMA_DIA As Double = gPARAMS02.UMA_Diario
            Dim c41 As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            Dim pago_prima As Double

            ' When 41 is captured, the first non-zero of Cap1, Cap2 and Cap3 wins, and all zero
            ' give 0. The computed branch runs only when 41 is not captured.
            If c41.Capturado Then
                If c41.Cap1 <> 0 Then
                    c41.Total = c41.Cap1
                ElseIf c41.Cap2 <> 0 Then
                    c41.Total = c41.Cap2
                ElseIf c41.Cap3 <> 0 Then
                    c41.Total = c41.Cap3
                Else
                    c41.Total = 0
                End If

            Else

                ' Unlike p_40_PremioPuntualidad, DVAC is not counted and DIASO is also deducted.
                ' The deductions are summed and subtracted once, which gives the same result as
                ' subtracting them one by one.
                dias = mCONCEPTOS.Item("DVIG").Total _
                    + mCONCEPTOS.Item("DPEND").Total _
                    + mCONCEPTOS.Item("DIASC").Total _
                    + mCONCEPTOS.Item("SEPD").Total

                dias -= mCONCEPTOS.Item("DIASF").Total _
                 + mCONCEPTOS.Item("DIASJ").Total _
                 + mCONCEPTOS.Item("DIASM").Total _
                 + mCONCEPTOS.Item("DIAST").Total _
                 + mCONCEPTOS.Item("DIASP").Total _
                 + mCONCEPTOS.Item("DIASR").Total _
                 + mCONCEPTOS.Item("DIASS").Total _
                 + mCONCEPTOS.Item("DIASX").Total _
                 + mCONCEPTOS.Item("DIASO").Total _
                 + mCONCEPTOS.Item("DINCAP").Total

                ' Example: DVIG 15, DIASF 1 and DINCAP 2 leave 12 days. With UMA_Diario 100 this
                ' gives 1200, which is then multiplied by PremioAsistenciaCp when CategoriaFactor
                ' is C, or by PremioAsistenciaSp otherwise.
                If dias < 0 Then dias = 0
                Dim diasSDI As Double = Factor_UMA_DIA * dias
                If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    c41.Total = diasSDI * gPARAMS02.PremioAsistenciaCp
                Else
                    c41.Total = diasSDI * gPARAMS02.PremioAsistenciaSp
                End If

            End If

            ' The attendance premium is fully taxed and, like 40, is not added to any accumulator
            ' here.
            c41.Exento = 0
            c41.Gravado = c41.Total - c41.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "42 FONDO DE AHORRO"
    '**************************************************************************************************
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
        CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Savings fund 42 comes from a capture or from payable days and salary. It is then capped
        ' at a limit derived from UMA_Diario, and whatever remains is fully exempt and added to
        ' EXEN. MOD_CALCULO F, for a concept not marked IsFiniquito, clears the fund to zero.
        Dim dias As Double
        Dim diasFact As Double = 0
        Dim diasDescuento As Double = 0
        Dim mFondo As Double = 0
        Dim mUMA As Double
        Dim mLIMITE_CP As Double
        Dim mFACTOR As Double
        Try

            With mPERIODO
                Dim MENSUAL As Integer
                MENSUAL = .Dias
            End With

            With mTRABAJADOR
                mUMA = gPARAMS02.UMA_Diario
                ' The limit is UMA_Diario × 30.4166 × 10 × 0.13, halved. For UMA_Diario 100:
                ' 3041.66 × 10 = 30416.6, × 0.13 = 3954.158, halved to 1977.079.
                mLIMITE_CP = mUMA * 30.4166 * 10 * 0.13
                mLIMITE_CP = mLIMITE_CP / 2

            End With

            With mCONCEPTOS

                ' A captured non-zero Cap1 is the fund, and a zero Cap1 gives a fund of 0.
                If .Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                        mFondo = .Item("42").Total

                    Else
                        mFondo = 0
                        .Item("42").Total = mFondo
                    End If

                    ' With MOD_CALCULO F and IsFiniquito false, all captures and Total are zeroed
                    ' and Capturado is cleared. The fund ends at 0, and later reads of 42 see it
                    ' as uncaptured.
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        '**** HASTA ESTE MOMENTO SOLO CUBRE LA CAPTURA
                        mFondo = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo
                        mCONCEPTOS.Item("42").Cap2 = mFondo
                        mCONCEPTOS.Item("42").Cap3 = mFondo
                        mCONCEPTOS.Item("42").Total = mFondo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    .Item("42").Exento = mFondo
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                Else


                    dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                    diasFact = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                    diasDescuento = .Item("DAUS").Total


                    ' The days used are DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus DAUS,
                    ' floored at zero.
                    dias = .Item("DNOM").Total + diasFact - diasDescuento
                    If dias <= 0 Then dias = 0

                    ' A trimmed TipoTrabajador starting with S selects FondoAhorroSp; any other
                    ' first character selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        mFACTOR = gPARAMS02.FondoAhorroSp
                    Else
                        mFACTOR = gPARAMS02.FondoAhorroCp
                    End If


                    ' The base is SueldoDiario times days plus the Total of concept 14, multiplied
                    ' by the factor: 200 × 15 + 0 at a factor of 0.1 gives 300. Cap1 records the
                    ' days that were used.
                    mFondo = (mTRABAJADOR.SueldoDiario * dias + .Item("14").Total) * mFACTOR
                    .Item("42").Cap1 = dias
                    .Item("42").Total = mFondo

                    ' This is the same F-mode clearing as in the captured branch, so a computed
                    ' fund is also zeroed when IsFiniquito is false.
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        '**** HASTA ESTE MOMENTO SOLO CUBRE LA CAPTURA
                        mFondo = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo
                        mCONCEPTOS.Item("42").Cap2 = mFondo
                        mCONCEPTOS.Item("42").Cap3 = mFondo
                        mCONCEPTOS.Item("42").Total = mFondo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If


                End If

                ' The cap applies to both branches. A fund of 300 stays under 1977.079, while a
                ' computed 2500 is cut to 1977.079.
                If mFondo > mLIMITE_CP Then
                    mFondo = mLIMITE_CP
                End If


                ' The capped fund replaces Total, is copied to EX42 and is added to EXEN. Exento
                ' equals Total, so Gravado for 42 is always 0.
                .Item("42").Total = mFondo
                .Item("EX42").Total = mFondo
                .Item("EXEN").Total += .Item("EX42").Total

                .Item("42").Exento = mFondo
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    'INTERESES FONDO DE AHORRO
    '**************************************************************************************************
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As _
   CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' For 42A the first non-zero of Cap1, Cap2 and Cap3 wins when captured, and all zero
            ' give 0. An uncaptured 42A keeps its existing Total.
            With mCONCEPTOS.Item("42A")
                '-------------------------------------------------------------------------------------------------------------------------
                '  42A: Intereses Fondo de Ahorro 
                '-------------------------------------------------------------------------------------------------------------------------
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
                End If
                ' Exento and Gravado are both set to zero and nothing is added to any accumulator,
                ' so the Total of 42A is not split.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

End Class
