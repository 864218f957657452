' Computes payroll perception concepts for one worker and period by reading and writing items of a
' shared concept collection, keyed by code strings such as "22", "30" or "PGR1". Each method sets
' an item's Total from the captured fields Cap1, Cap2 and Cap3, or derives it from the daily
' salary, a day count or a global parameter, and then splits it into Exento and Gravado. Most
' methods also add the Total into a group accumulator item (PGR1, PGR2 or PGR3) with +=. Results
' are written into the collection's items rather than returned, so callers read them back from the
' same collection. Day-count items such as DNOM, DVIG or DIASF, and the values in gPARAMS02, are
' read as they stand, so they must be filled before the methods that use them run. Any exception
' is caught and shown in a message box prefixed with the method name, and writes made before the
' failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fully taxable perception added to PGR1. Because the group is updated with +=, PGR1 must
    ''' already hold only the sum of earlier concepts, and calling this method twice in one
    ''' calculation adds the amount twice.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                ' The first non-zero of Cap1, Cap2 and Cap3, in that order, becomes Total: with
                ' Cap1 = 0 and Cap2 = 250 the Total is 250. When all three are zero, Total keeps
                ' whatever it held before, and that value is still added to PGR1.
                If Not (.Item("22").Cap1 = 0) Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf Not (.Item("22").Cap2 = 0) Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf Not (.Item("22").Cap3 = 0) Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("22").Total



                'OBTENEMOS LA PARTE EXENTA
                .Item("22").Exento = 0
                ' Exento is set to zero just above, so Gravado equals Total and the whole amount
                ' is taxable.
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With


        Catch Ex As Exception
            ' The error is reported to the user instead of being rethrown, so the caller continues
            ' with whatever the collection already holds, including any partial writes.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is taken as a ready amount. Cap2 is treated as a 30-day amount and is prorated by the
    ''' day count in DNOM, so DNOM must be computed before this runs. Cap3 is not read.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If Not (.Item("23").Cap1 = 0) Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf Not (.Item("23").Cap2 = 0) Then
                    ' The prorated value is computed as a Double with /, so there is no integer
                    ' truncation: Cap2 = 3000 with DNOM = 15 gives 3000 / 30 * 15 = 1500.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("23").Total

                '=========================================================================

                'OBTENEMOS LA PARTE EXENTA
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23_COMPENSACION_F_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only the Capturado flag decides whether Cap1 is copied into Total. When the concept is not
    ''' captured, Total keeps its previous value but is still added to PGR1 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("23A").Total

                '=========================================================================


                'OBTENEMOS LA PARTE EXENTA
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-non-zero choice among Cap1, Cap2 and Cap3 as p_22. The result is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If Not (.Item("24").Cap1 = 0) Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf Not (.Item("24").Cap2 = 0) Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf Not (.Item("24").Cap3 = 0) Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("24").Total

                '=========================================================================


                'OBTENEMOS LA PARTE EXENTA
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24_FONDO_FIJO_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Everything, including the PGR1 addition and the Exento/Gravado split, sits inside the
    ''' Capturado check. An uncaptured concept therefore leaves both the item and PGR1 untouched.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("25").Capturado Then
                    If Not (.Item("25").Cap1 = 0) Then
                        ' Cap1 is a count multiplied by the worker's daily salary (2 × 400 = 800).
                        ' Cap2 is used as a ready amount only when Cap1 is zero.
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not (.Item("25").Cap2 = 0) Then
                        .Item("25").Total = .Item("25").Cap2
                    End If

                    'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                    .Item("PGR1").Total += .Item("25").Total

                    '=========================================================================

                    'OBTENEMOS LA PARTE EXENTA
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento


                End If

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fully exempt concept that is not added to any PGR group. When it is not captured, the
    ''' previous Total is kept and becomes the exempt amount.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1


                End If


                'OBTENEMOS LA PARTE EXENTA
                .Item("26").Exento = .Item("26").Total
                ' The whole Total is moved into Exento, so Gravado is zero and this amount never
                ' raises a taxable total.
                .Item("26").Gravado = 0

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_26_RembolsoResponsabilidad : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fully exempt like p_26 and also kept out of the PGR groups, but Total is reset before
    ''' anything else.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            ' Resetting Total first makes an uncaptured concept end at 0, instead of carrying a
            ' value left from an earlier calculation into Exento.
            oConceptos.Item("27").Total = 0
            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If

                'OBTENEMOS LA PARTE EXENTA
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-non-zero choice among Cap1, Cap2 and Cap3 as p_22, fully taxable, added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If Not (.Item("28").Cap1 = 0) Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf Not (.Item("28").Cap2 = 0) Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf Not (.Item("28").Cap3 = 0) Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("28").Total

                '=========================================================================

                'OBTENEMOS LA PARTE EXENTA
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_INTERESES_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-non-zero choice among Cap1, Cap2 and Cap3 as p_22, fully taxable, added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If Not (.Item("29").Cap1 = 0) Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf Not (.Item("29").Cap2 = 0) Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf Not (.Item("29").Cap3 = 0) Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("29").Total

                '=========================================================================

                'OBTENEMOS LA PARTE EXENTA
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flag-driven copy of Cap1 as p_23A. It is fully taxable and added to PGR1 even when not
    ''' captured.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("29A").Total

                '=========================================================================


                'OBTENEMOS LA PARTE EXENTA
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29A_DIF_DE_SALARIO : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class may replace this rule. The exempt part is capped at 30 times
    ''' SalarioMinimoZona minus the exempt amount already accumulated this year in mANUALES("EX30").
    ''' Only the taxable remainder goes into PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim nLIMITE As Double

            'CALCULO TOTAL
            If mCONCEPTOS.Item("30").Capturado = True Then
                ' When captured, Cap2 is checked before Cap1, the reverse of most methods here.
                ' Cap2 is a ready amount, while Cap1 is a count multiplied by the daily salary (15
                ' × 400 = 6000). If both are zero, Total becomes 0.
                If Not (mCONCEPTOS.Item("30").Cap2 = 0) Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                ElseIf Not (mCONCEPTOS.Item("30").Cap1 = 0) Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0

                Else
                    mCONCEPTOS.Item("30").Total = 0

                End If
            Else
                ' Even without the capture flag, Cap1 × SueldoDiario is used, so a count left in
                ' Cap1 still produces an amount; with Cap1 = 0 the Total is 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt ceiling is 30 times SalarioMinimoZona: 200 gives 6000.
            nLIMITE = gPARAMS02.SalarioMinimoZona * 30

            ' The values are compared as strings, so amounts that differ only beyond the digits
            ' CStr prints count as equal and give a remaining limit of exactly 0, rather than a
            ' tiny floating-point remainder.
            If CStr(nLIMITE) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                nLIMITE = 0
            Else
                ' The remaining exempt room this year is the ceiling minus what was already
                ' exempted: 6000 − 4000 = 2000. An accumulated amount above the ceiling makes this
                ' negative, which the IIf below handles.
                nLIMITE = nLIMITE - mANUALES("EX30").AcumuladoAnual

            End If

            'CUALQUIER ALTERACION EN ESTE LIMITE SE PUEDE HACER DESDE EL PROGRAMA DE 
            'PARAMETROS DEL SISTEMA DE CALCULO DE NOMINAS
            nLIMITE = IIf(nLIMITE <= 0, 0.01, nLIMITE)


            ' By this point a limit of zero or less has been raised to 0.01 by the IIf, so an
            ' exhausted allowance still exempts one cent. Example: Total 5000 with limit 2000
            ' gives EX30 = 2000, PGR2 += 3000, Exento 2000 and Gravado 3000. EX30 in mCONCEPTOS
            ' holds this period's exempt part, while EX30 in mANUALES holds the year-to-date
            ' figure.
            If mCONCEPTOS.Item("30").Total > nLIMITE Then
                mCONCEPTOS.Item("EX30").Total = nLIMITE
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = nLIMITE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else
                ' At or below the limit the whole Total is exempt, so PGR2 gains 0 and Gravado is
                ' 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The exempt part is capped at 15 times UMA_Diario on each call, with no year-to-date
    ''' deduction. Only the excess goes into PGR3, and EX31 records the exempt part.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nUMA15 As Double

            'CALCULO TOTAL
            If oConceptos.Item("31").Capturado = True Then
                ' Inside the capture check, the first non-zero of Cap1, Cap2 and Cap3 wins, or 0
                ' if all are zero. When the concept is not captured, Total keeps its previous
                ' value and is still split below.
                If Not (oConceptos.Item("31").Cap1 = 0) Then
                    oConceptos.Item("31").Total = oConceptos.Item("31").Cap1

                ElseIf Not (oConceptos.Item("31").Cap2 = 0) Then
                    oConceptos.Item("31").Total = oConceptos.Item("31").Cap2

                ElseIf Not (oConceptos.Item("31").Cap3 = 0) Then
                    oConceptos.Item("31").Total = oConceptos.Item("31").Cap3

                Else
                    oConceptos.Item("31").Total = 0

                End If
            End If

            ' The cap is 15 times the daily UMA: a UMA of 100 gives 1500.
            nUMA15 = gPARAMS02.UMA_Diario * 15

            ' Example: Total 2000 against a cap of 1500 gives EX31 = 1500, PGR3 += 500, Exento
            ' 1500 and Gravado 500.
            If oConceptos.Item("31").Total > nUMA15 Then
                oConceptos.Item("EX31").Total = nUMA15
                oConceptos.Item("PGR3").Total += oConceptos.Item("31").Total - oConceptos.Item("EX31").Total

                oConceptos.Item("31").Exento = nUMA15
                oConceptos.Item("31").Gravado = oConceptos.Item("31").Total - oConceptos.Item("31").Exento


            Else
                ' At or below the cap the whole Total is exempt, PGR3 gains 0 and Gravado is 0.
                oConceptos.Item("EX31").Total = oConceptos.Item("31").Total
                oConceptos.Item("PGR3").Total += oConceptos.Item("31").Total - oConceptos.Item("EX31").Total

                oConceptos.Item("31").Exento = oConceptos.Item("31").Total
                oConceptos.Item("31").Gravado = oConceptos.Item("31").Total - oConceptos.Item("31").Exento


            End If

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap3 is a ready amount and takes priority. Otherwise Total is the product of Cap1 and Cap2.
    ''' The result is fully taxable and added to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("31A").Capturado Then
                    If Not (.Item("31A").Cap3 = 0) Then
                        .Item("31A").Total = .Item("31A").Cap3

                    Else
                        ' The product is zero when either factor is zero: Cap1 = 10 and Cap2 = 50
                        ' give 500, but Cap1 = 10 and Cap2 = 0 give 0.
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2

                    End If

                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR2").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes the same "31A" item as p_31A_COMPENSACION_PTU_ but adds to PGR1 instead of PGR2. If
    ''' both run, the later one sets the final Total, Exento and Gravado, while each adds its own
    ''' Total to its group.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("31A").Total

                '=========================================================================


                'OBTENEMOS LA PARTE EXENTA
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Inside the With block, oConceptos and mCONCEPTOS refer to the same collection object, so the
    ''' mixed names edit the same items. A captured concept with Cap1 and Cap2 both zero gets 0; an
    ''' uncaptured one keeps its old Total, which is still added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos

                If mCONCEPTOS.Item("32B").Capturado Then
                    If Not (mCONCEPTOS.Item("32B").Cap1 = 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                    ElseIf Not (mCONCEPTOS.Item("32B").Cap2 = 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2

                    Else
                        mCONCEPTOS.Item("32B").Total = 0

                    End If

                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR2").Total += .Item("32B").Total

                '=========================================================================

                'OBTENEMOS LA PARTE EXENTA
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Flag-driven copy of Cap1 like p_23A, fully taxable and added to PGR1; an uncaptured concept
    ''' keeps its old Total.
    ''' </summary>
    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos

                If mCONCEPTOS.Item("35").Capturado Then
                    mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1

                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("35").Total

                '=========================================================================

                'OBTENEMOS LA PARTE EXENTA
                mCONCEPTOS.Item("35").Exento = 0
                mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_35_PROPINAS_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium computed from the daily salary, the net counted days and a category factor from
    ''' gPARAMS02. It is fully taxable and is not added to any PGR group. A captured Cap value
    ''' replaces the computed amount.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'DIAS INCAPACIDADES
            Dim nDIAS_INCAP As Integer
            Dim nDIAS_FALTAS_INJUSTIFICADAS As Integer
            Dim nDIAS_EVENTOS As Double
            Dim nFACTOR_VIGENTE As Double = 1.16
            Dim nVALOR_UMA As Double
            Dim iCONTADOR As Double
            Dim nVALOR_POR_DIA As Double
            Dim RESULTADO As Double
            Dim c40 As CLS_CONCEPTO
            nVALOR_UMA = gPARAMS02.UMA_Diario
            c40 = mCONCEPTOS("40")
            '-----------
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                ' A trimmed CategoriaFactor equal to "C" selects PremioPuntualidadCp; every other
                ' value, blank included, selects PremioPuntualidadSp.
                RESULTADO = gPARAMS02.PremioPuntualidadCp


            Else
                RESULTADO = gPARAMS02.PremioPuntualidadSp

            End If

            'VERIFICAMOS SI TIENE IMPORTE CAPTURADO
            If c40.Capturado Then
                ' The first non-zero of Cap1, Cap2 and Cap3 becomes Total, or 0 if all are zero.
                ' The category factor chosen above is not applied to a captured amount.
                If Not (c40.Cap1 = 0) Then
                    c40.Total = c40.Cap1

                ElseIf Not (c40.Cap2 = 0) Then
                    c40.Total = c40.Cap2

                ElseIf Not (c40.Cap3 = 0) Then
                    c40.Total = c40.Cap3

                Else
                    c40.Total = 0

                End If

            Else
                'NO TIENE IMPORTE CAPTURADO

                iCONTADOR = mCONCEPTOS("DVIG").Total +
                    mCONCEPTOS("DVAC").Total +
                    mCONCEPTOS("DPEND").Total +
                    mCONCEPTOS("DIASC").Total

                'DESCONTAMOS LOS DIAS QUE NO SON CONTABLES
                iCONTADOR = iCONTADOR -
                    mCONCEPTOS("DINCAP").Total -
                        mCONCEPTOS("DIASF").Total -
                            mCONCEPTOS("DIASJ").Total -
                                mCONCEPTOS("DIASM").Total -
                                    mCONCEPTOS("DIAST").Total -
                                        mCONCEPTOS("DIASP").Total -
                                            mCONCEPTOS("DIASR").Total -
                                                mCONCEPTOS("DIASS").Total -
                                                    mCONCEPTOS("DIASX").Total


                ' The counted days are DVIG + DVAC + DPEND + DIASC, minus DINCAP, DIASF, DIASJ,
                ' DIASM, DIAST, DIASP, DIASR, DIASS and DIASX. With DVIG = 15 and DINCAP = 2 that
                ' is 13 days; at a daily salary of 400 and a factor of 0.1, the premium is 400 ×
                ' 13 × 0.1 = 520.
                nVALOR_POR_DIA = mTRABAJADOR.SueldoDiario * iCONTADOR
                c40.Total = nVALOR_POR_DIA * RESULTADO

                ' Any positive DIASF or DIASS cancels the premium entirely, on top of the days
                ' already deducted: DIASF = 1 gives a Total of 0.
                If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then c40.Total = 0

            End If
            'TOTAL
            c40.Exento = 0
            ' The premium is fully taxable whether it was captured or computed.
            c40.Gravado = c40.Total - c40.Exento
        Catch Ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Flag-driven copy of Cap1 like p_23A, fully taxable and added to PGR1; an uncaptured concept
    ''' keeps its old Total.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'ASIGNAMOS EL IMPORTE RECIBIDO
            With oConceptos
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If

                'OBTENEMOS EL GRUPO DE PERCEPCIONES TOTALES
                .Item("PGR1").Total += .Item("40A").Total

                '=========================================================================


                'OBTENEMOS LA PARTE EXENTA
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento

            End With


        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like p_40, but the daily base is UMA_Diario instead of the worker's salary, DVAC is not
    ''' counted and DIASO is also deducted. No absence item cancels the premium, and it is not added
    ''' to any PGR group.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim nDIAS_ASISTENCIAS As Double
            Dim nVALOR_UMA As Double
            Dim nVALOR_POR_DIA As Double
            Dim c41 As CLS_CONCEPTO
            nVALOR_UMA = gPARAMS02.UMA_Diario
            c41 = mCONCEPTOS("41")

            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero, and no factor is applied.
            If c41.Capturado Then
                If Not (c41.Cap1 = 0) Then
                    c41.Total = c41.Cap1

                ElseIf Not (c41.Cap2 = 0) Then
                    c41.Total = c41.Cap2

                ElseIf Not (c41.Cap3 = 0) Then
                    c41.Total = c41.Cap3

                Else
                    c41.Total = 0

                End If

            Else
                ' The counted days are DVIG + DPEND + DIASC minus the sum of the ten deduction
                ' items, DINCAP included: DVIG = 15 with DIASF = 1 gives 14 days.
                nDIAS_ASISTENCIAS = mCONCEPTOS("DVIG").Total +
                    mCONCEPTOS("DPEND").Total +
                        mCONCEPTOS("DIASC").Total

                'DESCONTAMOS LOS DIAS QUE NO SON CONTABLES
                nDIAS_ASISTENCIAS = nDIAS_ASISTENCIAS -
                         (mCONCEPTOS("DIASF").Total +
                            mCONCEPTOS("DIASJ").Total +
                                mCONCEPTOS("DIASM").Total +
                                    mCONCEPTOS("DIAST").Total +
                                        mCONCEPTOS("DIASP").Total +
                                            mCONCEPTOS("DIASR").Total +
                                                mCONCEPTOS("DIASS").Total +
                                                    mCONCEPTOS("DIASX").Total +
                                                        mCONCEPTOS("DIASO").Total +
                                                            mCONCEPTOS("DINCAP").Total)

                'SE OBTIENE EL TOTAL SIN FACTOR
                nVALOR_POR_DIA = nVALOR_UMA * nDIAS_ASISTENCIAS
                ' The factor is chosen by the trimmed CategoriaFactor as in p_40: a UMA of 100
                ' over 14 days with a factor of 0.1 gives 100 × 14 × 0.1 = 140.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    c41.Total = nVALOR_POR_DIA * gPARAMS02.PremioAsistenciaCp
                Else
                    c41.Total = nVALOR_POR_DIA * gPARAMS02.PremioAsistenciaSp
                End If

            End If
            'TOTAL
            c41.Exento = 0
            ' Exento is zero, so the whole premium is taxable.
            c41.Gravado = c41.Total - c41.Exento

        Catch Ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & Ex.Message)
        End Try

    End Function

End Class
