' Payroll calculation routines that read and write the totals of named concepts in a
' CLS_COLLECTION_CONCEPTOS, keyed by short codes such as PERC, DEDU, CHEQ or EXEN, using global
' parameters from gPARAMS02. Deductions are summed into DEDU, and the net PERC minus DEDU is
' routed to the concept for the worker's payment type. Other routines total exempt amounts and
' split them, build the payroll-tax and IETU bases, and settle the foreign-currency concept 01A.
' Helpers load captured amounts into perception and deduction concepts and add taxable amounts per
' regulation. Order matters: DEDU and PERC must be final before the net routines, EXEN before its
' split, and CHEQ before 01A. Each routine shows any exception in a message box and does not
' rethrow, so totals set before the failure stay as they are.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region " CALCULOS NOMINA 5.0 "

    ' RECEPTOR DE DEDUCCIONES E IMPUESTOS
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO

        Try

            ' DEDU is reset first, so repeated calls do not add up. For example, deductions of 120
            ' and 80 flagged Totaliza and one of 50 that is not flagged give DEDU 200. The
            ' function has no As clause and never assigns its name, so it returns Nothing; its
            ' result lives only in the collection.
            mCONCEPTOS("DEDU").Total = 0 'Percepciones

            For Each CONCEPTO In mCONCEPTOS

                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza = True Then

                    mCONCEPTOS("DEDU").Total += CONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The net pay is taken once from PERC and DEDU as they stand, so both must already
                ' be computed. For example, PERC 1000 and DEDU 250 give 750.
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' All three payment concepts were zeroed above, so only the matching one carries
                ' the net. The payment type is trimmed and upper-cased, so " cheque " goes to
                ' CHEQ. Any other payment type leaves TARJ, CHEQ and TOTA all at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like the routine above, but when there are deductions it also calls CreaSobreGiro with
    ''' the worker key, the period's current sequence, the net and the period key, and records in
    ''' SGIRO how far the net is below zero.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total
                Dim SGirosaSueldo As Integer


                ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps whatever value it
                ' already had.
                If .Item("DEDU").Total = 0 Then
                Else
                    SGirosaSueldo = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, Total, mPERIODO.Clave.Trim())



                    ' For example, PERC 500 and DEDU 700 give a net of -200, so SGIRO becomes 200.
                    ' The payment concept below still receives -200.
                    If Total < 0 Then
                        Dim Total2 = Total * (-1)
                        .Item("SGIRO").Total = Total2
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS


                    ' Runs only for card or cheque payment; for any other type CHEQ1 keeps its
                    ' previous value. PERC 2000 with 51, 59, 65 and REDO at 100 each gives 1600.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)

                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Only cash payment sets TOTA, here to PERC minus DEDU; for other payment types TOTA
            ' is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    'OJO ES UNA PRUEBA.
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim rTOTAL_EXENTO As Double
        Dim CONCEPTO As CLS_CONCEPTO

        Try

            rTOTAL_EXENTO = 0


            For Each CONCEPTO In mCONCEPTOS

                ' And binds tighter than Or, so this reads as (a "P" concept with a nonzero total)
                ' or key "49". Concept 49 therefore adds its Exento whatever its type or total.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 Or CONCEPTO.Clave.Trim = "49" Then
                    rTOTAL_EXENTO += CONCEPTO.Exento
                End If
            Next

            ' The sum is built in a local variable and written once, so EXEN is replaced, not
            ' added to, on each call.
            mCONCEPTOS("EXEN").Total = rTOTAL_EXENTO

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'VALIDA Factor de exenciòn 
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcentaje As Double
                    Dim Deducible As Double

                    ' Only runs when the factor is nonzero; otherwise EXDED and EXNDE keep their
                    ' old values. With a factor of 53, an EXEN of 1000 gives EXDED 530 and EXNDE
                    ' 470, so the two always add back to EXEN.
                    Porcentaje = gPARAMS02.FactorSubcidio / 100
                    Deducible = .Item("EXEN").Total * Porcentaje

                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = .Item("EXEN").Total - Deducible

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' All the work is done by GENERA_PERCEPCION_GRAVADA_. This wrapper only turns any
            ' exception into a message box.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO, sConceptos As String

        Try

            ' The three accumulators are zeroed before the loop, so each call rebuilds them from
            ' the current totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in the list, also wrapped in commas
                ' and without blanks, so only a whole key matches.
                sConceptos = "," & CONCEPTO.Clave.Trim() & ","

                ' InStr returns a position, and And combines it bitwise with the Boolean tests.
                ' True counts as -1, so the result is nonzero only when the key is found and every
                ' other test is true. For example, the list "1, 2,10" becomes ",1,2,10,", which
                ' matches key "10" but not "0".
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", sConceptos) _
                   And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 _
                   And CONCEPTO.Totaliza = True Then

                    ' B2%N collects the base and 2%SN the base times the parameter. With a
                    ' parameter of 0.02, a perception of 1000 adds 1000 and 20.
                    mCONCEPTOS("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CONCEPTO.Total

                End If

                ' This match uses the whole comma-delimited key and does not check the type, the
                ' total or Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim() & ",") > 0 Then

                    mCONCEPTOS("BIETU").Total += CONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Stores the worker's incapacity and absence days as concept totals, so later
                ' formulas can read them from the collection.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                ' Card and cheque payments zero CHEQ only; TARJ is not touched. Every other
                ' payment type, including unknown ones, zeroes TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function


    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The leading dot in the body refers to the innermost With, mCONCEPTOS. The outer With
            ' blocks on the worker and period do not change any lookup.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim rTotal As Double
                        Dim Dias As Integer
                        Dim mdias, mIndemniza As Double

                        Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        mdias = .Item("50").Total
                        ' Nothing happens unless 01A has a captured amount. If only Cap2 is set,
                        ' it is taken as a local-currency amount, as Cap3 is.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or _
                            .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            Else
                                .Item("01A").Total = .Item("01A").Cap2
                            End If
                            ' Half of the 01A amount is the default base for concept 61. Any
                            ' amount captured on 61 or 50 takes priority over the derived values
                            ' below.
                            mIndemniza = .Item("01A").Total / 2
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' For example, 01A Cap1 100 with TipoCambio 20 gives 01A 2000 and
                                ' a half of 1000; with 65A at 150, concept 61 becomes 850. The
                                ' result is written back to Cap1 and marked as captured, so a
                                ' later call on the same objects reuses the stored 850 instead of
                                ' recomputing it.
                                .Item("61").Total = mIndemniza - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            If .Item("50").Cap1 <> 0 Then
                                ' Total is Cap1 less CHEQ; Cap1 itself is kept as stored, so CHEQ
                                ' must be final before this runs.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' Concept 50 defaults to concept 61's total less CHEQ. With 61 at
                                ' 850 and CHEQ at 300, Cap1 is 850 and the total is 550. As with
                                ' 61, the stored Cap1 sends later calls into the first branch.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO

        Try

            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim()) Then


                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region


#Region " PERCEPCIONES "

    ''' <summary>
    ''' Fills in perception concepts from captured amounts and sets their taxable part. It works
    ''' only on concepts whose total is still 0, so totals already computed by formulas are kept.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS

                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And _
                  CONCEPTO.Total = 0 Then

                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, in that
                    ' order. A concept that is not captured keeps its total of 0.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If

                    End If
                    CONCEPTO.Exento = 0
                    ' Exempt is reset for every perception handled here. Only class "NORMAL",
                    ' compared exactly without trimming, is fully taxable; any other class gets
                    ' Gravado 0.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)

                End If

            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds Total minus Exento to the accumulator for the concept's regulation. For
            ' example, 1200 with 200 exempt under Reglamento2 adds 1000 to PGR2. Other regulation
            ' values add nothing, and the accumulators are never reset here.
            Select Case mCONCEPTO.Reglamento
                Case TipoReglamento.Reglamento1
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case TipoReglamento.Reglamento2
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case TipoReglamento.Reglamento3
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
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
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS

                ' Unlike perceptions, every deduction is handled whatever its current total. A
                ' captured deduction's total is overwritten by its first nonzero Cap value, or by
                ' 0.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance handling applies only to deductions that are not captured, when
                        ' the caller asks for it and the concept tracks a balance. The totals then
                        ' come from fnCALCULaSALDoCONCEPTo with the balances and the operation.
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never exempt or taxable, so both parts are zeroed for every
                    ' deduction.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If


            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    '__________________________ FUNCIONES
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dDiaMesIngreso As String
        Dim dAnios2 As Date
        Dim dAnios As Integer
        ' Only the day and month of the hire date are used; its year is ignored.
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        ' Vemos si es bisiesto
        If mes = 2 And dia = 29 Then
            ' A 29 February hire date falls on 28 February in a non-leap year, so the anniversary
            ' string is always a valid date.
            If Not Date.IsLeapYear(Date.Now.Year) Then
                dDiaMesIngreso = (dia - 1).ToString + "/" + mes.ToString + "/" + Date.Now.Year.ToString
            Else
                dDiaMesIngreso = dia.ToString + "/" + mes.ToString + "/" + Date.Now.Year.ToString
            End If
        Else
            dDiaMesIngreso = dia.ToString + "/" + mes.ToString + "/" + Date.Now.Year.ToString
        End If

        ' The string is built as day/month/year, so Convert.ToDateTime reads it correctly only
        ' when the current culture parses dates in that order.
        dAnios2 = Convert.ToDateTime(dDiaMesIngreso)
        ' DateDiff counts whole days from midnight of the anniversary to now. On the anniversary
        ' day itself that is 0, so the previous year's date is returned.
        dAnios = DateDiff(DateInterval.Day, dAnios2, Date.Now)

        If dAnios > 0 Then

            Return dAnios2
        Else
            ' When this year's date has not yet passed, the same construction is repeated for last
            ' year, with the leap-year check against last year. For example, a hire on day 15 of
            ' month 3 checked on 1 February returns last year's 15 March.
            If mes = 2 And dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    dDiaMesIngreso = (dia - 1).ToString + "/" + mes.ToString + "/" + (Date.Now.Year - 1).ToString
                Else
                    dDiaMesIngreso = dia.ToString + "/" + mes.ToString + "/" + (Date.Now.Year - 1).ToString
                End If
            Else
                dDiaMesIngreso = dia.ToString + "/" + mes.ToString + "/" + (Date.Now.Year - 1).ToString
            End If

            Return Convert.ToDateTime(dDiaMesIngreso)
        End If

    End Function

#End Region

End Class
