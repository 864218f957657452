' Computes payroll formula concepts for one worker and period by reading and rewriting the Total,
' Exento and captured amounts (Cap1, Cap2, Cap3) of concepts fetched by key from the collection,
' such as "PERC", "DEDU" and "CHEQ". The formulas depend on call order: DEDU must be summed before
' the net-pay formulas read it, EXEN before it is split into EXDED and EXNDE, and CHEQ before the
' 01A formula derives concept 50 from it. Rates and concept lists come from the shared gPARAMS02
' parameters. Every routine catches its own exceptions and shows a message box instead of
' propagating, so a failure leaves totals partly updated and the run continues.
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds DEDU from zero: every concept whose trimmed type is "D" and whose Totaliza flag is
    ''' set adds its Total. It is only as current as those deduction totals, so it must run after
    ''' they are filled. Example: deductions of 120 and 80 with Totaliza set, plus one of 50 without
    ''' it, leave DEDU at 200.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        DEDU 
        'DESCRIPCION  DEDUCCIONES  
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, written to one of TARJ, CHEQ or TOTA by the worker's payment
    ''' type, compared trimmed and uppercased. All three are zeroed first, so only the matching
    ''' bucket holds an amount, and a type other than the three listed leaves all of them at zero.
    ''' Example: PERC 5000, DEDU 1200 and type "cheque " give CHEQ 3800, TARJ 0, TOTA 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        CHEQ 
        'DESCRIPCION  NOMINA ELECTRONICA  
        'TOTALIZA     SI 
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try

            With mCONCEPTOS
                Dim mPAGO As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mPAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mPAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mPAGO
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ' PAGO =  TODOS LOS PAGOS SIN SGIRO
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        CHEQ 
        'DESCRIPCION  NOMINA ELECTRONICA  
        'TOTALIZA     SI 
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            Dim mPAGO As Double
            Dim retVal As Integer
            With mCONCEPTOS
                ' Routes net pay like the first CHEQ formula, but when DEDU is nonzero the net
                ' amount is also passed to CLS_CONCEPTO.CreaSobreGiro with the worker key, current
                ' sequence and period key.
                mPAGO = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is zero no overdraft is generated and SGIRO keeps whatever value it
                ' already had.
                If Not .Item("DEDU").Total = 0 Then
                    'GENERA SU SALDO DE SOBRE GIRO 
                    retVal = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPAGO, mPERIODO.Clave.Trim)
                    ' Only a negative net creates a shortfall: PERC 800 and DEDU 1000 give a net
                    ' of -200, so SGIRO becomes 200, while the -200 itself is still routed to the
                    ' payment bucket below.
                    If mPAGO < 0.0# Then
                        Dim mSOBRE As Double = mPAGO * -1.0#
                        .Item("SGIRO").Total = mSOBRE
                    Else
                        .Item("SGIRO").Total = 0.0#
                    End If
                End If

                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mPAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mPAGO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mPAGO
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        CHEQ1 
        'DESCRIPCION NOMINA ELEC DIVISAS EXTRANJERAS   
        'TOTALIZA     SI
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try

            ' Only card or cheque payers get CHEQ1; for any other type it keeps its previous
            ' Total. The amount is PERC less concepts 51, 59, 65 and REDO, not less the whole DEDU
            ' sum. Example: PERC 3000 with 51 = 200, 59 = 0, 65 = 100 and REDO = 50 gives CHEQ1
            ' 2650.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        TOTA 
        'DESCRIPCION  NOMINA EN EFECTIVO 
        'TOTALIZA     SI
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try

            ' Only cash payers are written; for other types TOTA is left as it was, unlike the
            ' CHEQ formulas, which zero it.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        EXEN 
        'DESCRIPCION  EXENTOS
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:  
        'SALDO1       
        '************************************************
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim total As Double = 0.0#
            ' VB's And binds tighter than Or, so the test reads (type "P" and nonzero Total) or
            ' key "49": concept 49 adds its Exento whatever its type or Total. Exento amounts are
            ' summed, not Totals, and EXEN is assigned once after the loop, replacing its earlier
            ' value.
            For Each mCONCEPTO In mCONCEPTOS
                'SUMA TODOS LOS EXENTOS DE LAS PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0.0# Or mCONCEPTO.Clave.Trim = "49" Then total += mCONCEPTO.Exento
            Next

            With mCONCEPTOS

                .Item("EXEN").Total = total

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        EXDED
        'DESCRIPCION  EXENTO DEDUCIBLE 
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            With mCONCEPTOS
                ' A zero FactorSubcidio skips the split, leaving EXDED and EXNDE with their prior
                ' values. The factor is a percentage: EXEN 1000 with a factor of 30 gives EXDED
                ' 300 and EXNDE 700, so the two always add back to EXEN, which must already be
                ' computed.
                If Not gPARAMS02.FactorSubcidio = 0.0# Then
                    Dim porcentaje As Double = gPARAMS02.FactorSubcidio / 100.0#
                    Dim Deducible As Double = .Item("EXEN").Total * porcentaje 'multiplica el factor del porcentaje %
                    Dim noDeducible As Double = .Item("EXEN").Total - Deducible

                    .Item("EXDED").Total = Deducible   'almacena el resultado del calculo exento * factor parametros de subsidio ISSSTE
                    .Item("EXNDE").Total = noDeducible

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        PGR1 
        'DESCRIPCION  PERCEPCION GRAVADA 
        'TOTALIZA       
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            ' All the work is in GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the
            ' message-box error handling.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        2%SN 
        'DESCRIPCION  2% SOBRE NOMINA  
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' The three accumulators are zeroed before the loop because both checks below only add
            ' to them.
            mCONCEPTOS("2%SN").Total = 0.0#
            mCONCEPTOS("B2%N").Total = 0.0#
            mCONCEPTOS("BIETU").Total = 0.0#

            For Each mCONCEPTO In mCONCEPTOS

                ' The commas match the key together with its separators in Conceptos2pSn.
                ' The IETU check below also matches the key between commas.
                Dim CLAVE As String = mCONCEPTO.Clave.Trim & ","

                'Genera 2% sobre nomina para IETU
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0.0# And mCONCEPTO.Totaliza Then
                    ' A perception listed in Conceptos2pSn with a nonzero Total and Totaliza set
                    ' adds Total times _2PorcientoSobreNomina to 2%SN and its plain Total to the
                    ' base B2%N; with a rate of 0.02 a concept of 1000 adds 20 and 1000. InStr
                    ' returns a position, and any nonzero position counts as a match; spaces are
                    ' stripped from the list first, so "01, 02" still matches key 02.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If

                'BASE IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' BIETU takes every listed concept regardless of type, Total or Totaliza,
                    ' because this check has no other condition.
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        DINCAP 
        'DESCRIPCION  DIAS DE INCAPACIDAD  
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            ' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then
            ' clears the payment amount: CHEQ for card or cheque payers, TOTA for any other type.
            ' TARJ is not cleared here.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo


            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0.0#
            Else
                mCONCEPTOS("TOTA").Total = 0.0#
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        01A 
        'DESCRIPCION  DIVISAS EXTRANJERAS 
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:  
        'SALDO1       
        '************************************************
        Try
            With mTRABAJADOR
            End With

            With mPERIODO
            End With

            With mCONCEPTOS

                'EL QUINCENAL O SEMANAL
                Dim DIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mINFONAVIT As Double = .Item("50").Total
                Dim mINFONAVIT_ As Double = 0.0#

                ' Nothing changes unless 01A has at least one captured amount. Cap1 is multiplied
                ' by gPARAMS02.TipoCambio and Cap3 is taken as is; when only Cap2 is set, the 01A
                ' Total is left alone and the half used for concept 61 stays 0.
                If Not .Item("01A").Cap1 = 0.0# Or Not .Item("01A").Cap2 = 0.0# Or Not .Item("01A").Cap3 = 0.0# Then

                    If Not .Item("01A").Cap1 = 0.0# Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mINFONAVIT_ = .Item("01A").Total / 2.0#

                    ElseIf Not .Item("01A").Cap3 = 0.0# Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mINFONAVIT_ = .Item("01A").Total / 2.0#
                    End If

                    'CON EL VALOR DE 01A ==> PERC, 
                    'determina lo que le toca de infonavit y lo justifias con el concepto de derecho infonavit
                    'infonavit tiene que ir por pesos a diferencia de Fondo de ahorro primero
                    If Not .Item("61").Cap1 = 0.0# Then
                        ' A captured amount on 61 wins, checked in the order Cap1, Cap2, Cap3.
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf Not .Item("61").Cap2 = 0.0# Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf Not .Item("61").Cap3 = 0.0# Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' Without a capture, 61 becomes half of 01A minus 65A and is stored back
                        ' as Cap1, flagged Capturado and recorded through InsertIncidencia with
                        ' the worker key; on a later run that nonzero Cap1 takes the first branch.
                        ' Example: 01A Cap1 100 with TipoCambio 20 gives 01A 2000, half 1000, and
                        ' with 65A at 150, 61 becomes 850.
                        .Item("61").Total = mINFONAVIT_ - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        Call .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    'Si capturan en pesos y no colocan en dolares  
                    'Convertir dolares a pesos      
                    If Not .Item("50").Cap1 = 0.0# Then
                        'Determina lo que le toca infonavit y lo justifica con el concepto de infonavit    
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        ' When 50 has a Cap1, that capture is overwritten with itself minus the
                        ' CHEQ total before it becomes the Total and is recorded through
                        ' InsertIncidencia.
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        Call .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf Not .Item("50").Cap2 = 0.0# Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf Not .Item("50").Cap3 = 0.0# Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' Without a capture, 50 is derived from 61 less CHEQ, which is why 61 is
                        ' settled first and CHEQ must already hold its amount. Continuing the
                        ' example, CHEQ 300 gives 50 = 850 - 300 = 550, stored as Cap1 and flagged
                        ' like 61.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        Call .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CLAVE        IETU 
        'DESCRIPCION  IETU 
        'TOTALIZA     
        'TIPO         FORMULA      
        'Condición:   
        'SALDO1       
        '************************************************
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region "FUNCIONES"

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)

        'Establece el IMPORTE TOTAL de los Conceptos Manuales en los conceptos
        'de percepcion usados en la formula para realizar los calculos.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' Only perceptions whose Total is still zero are touched, so amounts already
                    ' computed are kept. For a captured one, the first nonzero of Cap1, Cap2 and
                    ' Cap3 becomes the Total, or 0 when all are zero.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0.0# Then
                        If .Capturado Then
                            If Not .Cap1 = 0.0# Then
                                .Total = .Cap1
                            ElseIf Not .Cap2 = 0.0# Then
                                .Total = .Cap2
                            ElseIf Not .Cap3 = 0.0# Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0#
                            End If
                        End If

                        .Exento = 0.0#
                        ' Every touched perception restarts with no exempt part and is wholly
                        ' taxable only when ClaseCon equals "NORMAL" exactly, untrimmed; otherwise
                        ' Gravado is 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)

                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Adds the taxable part, Total minus Exento, of one concept to PGR1, PGR2 or PGR3 by
            ' its Reglamento code 80, 86 or 79; any other code adds nothing. The targets are only
            ' added to, so they build on whatever they held. Example: Total 1500, Exento 400 and
            ' code 80 add 1100 to PGR1.
            Select Case mCONCEPTO.Reglamento
                Case Is = 80 'PGR1
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 86 'PGR2
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 79 'PGR3
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            For Each mCONCEPTO In mCONCEPTOS
                ' For each deduction, a manual capture takes priority: the first nonzero of Cap1,
                ' Cap2 and Cap3 becomes the Total, or 0 when all are zero. Without a capture,
                ' fnCALCULaSALDoCONCEPTo runs only when AplicaSaldos is set and the concept
                ' manages a balance; otherwise the Total is left as it was.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If mCONCEPTO.Capturado Then
                        If Not mCONCEPTO.Cap1 = 0.0# Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0.0#
                        End If
                    Else 'si no tiene carga manual
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions carry no exempt or taxable split, so both are cleared for every
                    ' deduction, captured or not.
                    mCONCEPTO.Exento = 0.0#
                    mCONCEPTO.Gravado = 0.0#
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso before today, measured against the system
    ''' clock rather than the payroll period. The date is built as a d/M/yyyy string and parsed with
    ''' the invariant culture, so the machine's regional date format does not matter.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim DiferenciasAniversario As Integer
        Dim FechaAniversario As Date
        Dim wFecha As String

        Dim DDA As Integer
        Dim MMA As Integer
        Dim YYYY As Integer

        MMA = FechaIngreso.Month
        DDA = FechaIngreso.Day

        'WFECHA 
        If MMA = 2 And DDA = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                wFecha = CStr(DDA - 1) & "/" & CStr(MMA) & "/" & DateTime.Now.Year.ToString
            Else
                wFecha = CStr(DDA) & "/" & CStr(MMA) & "/" & DateTime.Now.Year.ToString
            End If
        Else
            wFecha = CStr(DDA) & "/" & CStr(MMA) & "/" & DateTime.Now.Year.ToString
        End If

        'FechaAniversario
        FechaAniversario = DateTime.ParseExact(wFecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        'NO ES ANIVERSARIO
        DiferenciasAniversario = CInt(DateDiff(DateInterval.Day, FechaAniversario, DateTime.Now))
        ' Now carries the time of day while the anniversary is at midnight, so on the anniversary
        ' itself the day difference is 0 and the previous year's date is returned. Example: a 15
        ' March hire checked in May gives 15 March of this year; checked in February or on 15
        ' March, it gives 15 March of last year.
        If DiferenciasAniversario > 0 Then
            Return FechaAniversario
        Else  'Si es anivirsario exacto

            ' The previous-year date repeats the 29 February adjustment, tested against that
            ' year's leap status.
            If MMA = 2 And DDA = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    wFecha = CStr(DDA - 1) & "/" & CStr(MMA) & "/" & CStr(DateTime.Now.Year - 1)
                Else
                    wFecha = CStr(DDA) & "/" & CStr(MMA) & "/" & CStr(DateTime.Now.Year - 1)
                End If
            Else
                wFecha = CStr(DDA) & "/" & CStr(MMA) & "/" & CStr(DateTime.Now.Year - 1)
            End If

            Return DateTime.ParseExact(wFecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        End If

    End Function

#End Region

End Class
