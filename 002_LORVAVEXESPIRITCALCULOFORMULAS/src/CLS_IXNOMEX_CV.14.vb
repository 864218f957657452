' Payroll formulas that read and write the totals of concepts, held in a collection keyed by short
' codes, for one worker and one period at a time. Each formula takes the worker, the period and
' the concept collection, and updates the Total (and sometimes the captured amounts) of named
' concepts. The formulas therefore depend on order: DEDU must be summed before the net-pay
' methods, EXEN before its split into deductible parts, and CHEQ before concept 50 is derived in
' the foreign-currency method. Every method catches its own exceptions, shows the message in a
' MessageBox and returns normally, so a later step runs on whatever totals were left. The
' protected helpers fill perception and deduction totals from captured amounts or balances and add
' taxable amounts to the PGR groups, and fnUltimoAniversario gives the latest anniversary of a
' hire date.
Imports ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ENUMERADOR As CLS_CONCEPTO
        Try
            ' DEDU is cleared and then rebuilt as the sum of every concept whose trimmed
            ' TipoConcepto is exactly "D", with no case folding, and whose Totaliza flag is set.
            ' Example: deductions of 300 and 200 with Totaliza on, and one of 100 with it off,
            ' leave DEDU at 500. The net-pay methods below read DEDU, so this must run before
            ' them.
            mCONCEPTOS("DEDU").Total = 0
            For Each ENUMERADOR In mCONCEPTOS
                If ENUMERADOR.TipoConcepto.Trim = "D" And ENUMERADOR.Totaliza Then _
                   mCONCEPTOS("DEDU").Total += ENUMERADOR.Total
            Next

        Catch ex As Exception
            ' On a failure the message is shown and the method returns normally, leaving DEDU with
            ' whatever was added so far.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is perceptions minus deductions, so PERC and DEDU must already be final.
                ' Example: PERC 12000 and DEDU 2500 give 9500.
                Dim TOTAL_NETO = .Item("PERC").Total - .Item("DEDU").Total

                ' All three payment concepts are cleared first, so after this exactly one of them
                ' carries the net, or none when TipoPago is not one of the three names matched
                ' below.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' TipoPago is trimmed and upper-cased, so "tarjeta " matches too. Card pay goes to
                ' TARJ, cheque to CHEQ and cash to TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL_NETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TOTAL_NETO = .Item("PERC").Total - .Item("DEDU").Total

                ' SGIRO is only touched when there are deductions; with DEDU at zero it keeps
                ' whatever it held before.
                If .Item("DEDU").Total = 0 Then
                Else


                    ' CreaSobreGiro is called with the worker key, the period's current sequence,
                    ' the net and the period key, whether the net is positive or negative.
                    Dim ValoR = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, TOTAL_NETO, mPERIODO.Clave.Trim)
                    ' A negative net is stored in SGIRO as a positive amount. Example: PERC 1000
                    ' and DEDU 1300 give a net of -300, so SGIRO becomes 300, while the payment
                    ' concept below still receives -300.
                    If TOTAL_NETO < 0 Then
                        Dim SobreGiro As Double = TOTAL_NETO * -1
                        .Item("SGIRO").Total = SobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                ' From here on the steps match c_CHEQ_NOMINA_ELECTRONICA_.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL_NETO
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' CHEQ1 is only written for card or cheque payment; for any other TipoPago it keeps
            ' its earlier value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 subtracts a fixed set of four concepts from PERC instead of DEDU.
                    ' Example: PERC 10000 with 51 = 500, 59 = 300, 65 = 200 and REDO = 0 gives
                    ' 9000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payment writes TOTA, with the same PERC minus DEDU net; TOTA is not
            ' cleared for other payment types.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ENUMERADOR As CLS_CONCEPTO
        ' TOTAL_EXENTO collects the exempt parts and is written to EXEN once, after the loop.
        Dim TOTAL_EXENTO As Double
        Try
            TOTAL_EXENTO = 0
            For Each ENUMERADOR In mCONCEPTOS
                ' And binds tighter than Or, so a concept counts when it is a perception with a
                ' non-zero total, or when its key is 49 whatever its type or total. Its Exento
                ' value is added, not its Total.
                If ENUMERADOR.TipoConcepto.Trim = "P" And Not ENUMERADOR.Total = 0 _
                   Or ENUMERADOR.Clave.Trim = "49" Then _
                   TOTAL_EXENTO += ENUMERADOR.Exento
            Next
            mCONCEPTOS("EXEN").Total = TOTAL_EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' With FactorSubcidio at zero nothing is written, so EXDED and EXNDE keep their
                ' earlier values. EXEN must be computed first.
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    ' FactorSubcidio is a percentage. Example: a factor of 40 and EXEN of 1000
                    ' give EXDED 400 and EXNDE 600, so the two always add back to EXEN.
                    Dim FACTOR_SUBSCIDIO = (gPARAMS02.FactorSubcidio) / 100
                    Dim EXENTO_DEDUCIBLE = .Item("EXEN").Total * FACTOR_SUBSCIDIO
                    Dim EXENTO_NO_DEDUCIBLE = .Item("EXEN").Total - EXENTO_DEDUCIBLE
                    .Item("EXDED").Total = EXENTO_DEDUCIBLE
                    .Item("EXNDE").Total = EXENTO_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    '-----------------------------------------------------------------------------
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' PGR1 PERCEPCION GRAVADA 1, 80 SUELDO+VA(imss)
        Try
            ' The work is in GENERA_PERCEPCION_GRAVADA_, which gets the same three arguments; an
            ' exception escaping it is reported under this method's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    '_______________________________________________________________________________________________________________________________
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim _CONCEPTO As CLS_CONCEPTO
        Dim CLAVE As String
        Try

            With mCONCEPTOS
                ' The three accumulators are cleared before the loop because each qualifying
                ' concept adds to them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each _CONCEPTO In mCONCEPTOS
                    'Verificación de cuales percepciones afectan los 2% sobre nómina.
                    CLAVE = _CONCEPTO.Clave.Trim & ","
                    ' The clave is looked up as a whole entry of the comma-separated list.
                    ' InStr returns 0 when it is absent, which converts to False.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & CLAVE) And
                       _CONCEPTO.TipoConcepto.Trim = "P" And
                       _CONCEPTO.Total <> 0 And
                       _CONCEPTO.Totaliza Then
                        ' Each qualifying total times the rate parameter is added to 2%SN, while
                        ' B2%N keeps the untaxed base. Example: a total of 5000 with a rate of
                        ' 0.02 adds 100 to 2%SN and 5000 to B2%N.
                        .Item("2%SN").Total += _CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += _CONCEPTO.Total
                    End If
                    ' BIETU uses its own key list and, unlike the 2% check, takes concepts of any
                    ' type, with zero totals or without Totaliza.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & _CONCEPTO.Clave.Trim & ",") Then
                        .Item("BIETU").Total += _CONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Incapacity and absence days are copied from the worker into the concepts as
                ' plain totals.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque both clear CHEQ here, and any other TipoPago, including unknown
                ' ones, clears TOTA; TARJ is not touched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO

                    Dim LN_MES = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial),
                                                      DateAndTime.Month(.FechaInicial))
                    ' Inside the nested With blocks a leading dot refers to the innermost object,
                    ' so every .Item below reads mCONCEPTOS.
                    With mCONCEPTOS
                        Dim _50 = mCONCEPTOS.Item("50").Total

                        ' Nothing is calculated unless 01A has at least one captured amount;
                        ' otherwise 61 and 50 keep their values.
                        If Not .Item("01A").Cap1 = 0 Or
                           Not .Item("01A").Cap2 = 0 Or
                           Not .Item("01A").Cap3 = 0 Then
                            ' DIVISAS EXTRANJERAS CON CAPTURA.
                            Dim PRIMERA_QUINCENA As Double
                            ' Cap1 is an amount in foreign currency converted with
                            ' gPARAMS02.TipoCambio, while Cap3 is taken as it is. Example: Cap1 =
                            ' 1000 and TipoCambio = 20 give 01A = 20000 and a half of 10000. When
                            ' only Cap2 is set, neither branch runs, so 01A keeps its total and
                            ' PRIMERA_QUINCENA stays 0.
                            If Not .Item("01A").Cap1 = 0 Then
                                'CAP 1
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                                PRIMERA_QUINCENA = mCONCEPTOS.Item("01A").Total / 2
                            ElseIf Not .Item("01A").Cap3 = 0 Then
                                'CAP 3
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                                PRIMERA_QUINCENA = mCONCEPTOS.Item("01A").Total / 2
                            End If
                            '61 (DIVISAS EXTRANJERAS 2) RECIBO DE MONEDA EXTRANJERA. SE 50% DE 01A, SI SE CAPTURO: 65A=1/2 MES DEL 01A CAPTURADO*TC.
                            If Not .Item("61").Cap1 = 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                            ElseIf Not .Item("61").Cap2 = 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                            ElseIf Not .Item("61").Cap3 = 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                            Else
                                ' Without a capture, 61 is half of 01A less 65A, so 65A must be
                                ' computed before this. Example: a half of 10000 and 65A = 2000
                                ' give 8000. The result is stored back as Cap1 and marked captured
                                ' with an incidence for the worker, so later passes take the Cap1
                                ' branch and keep the value.
                                mCONCEPTOS.Item("61").Total = PRIMERA_QUINCENA - mCONCEPTOS.Item("65A").Total
                                mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                mCONCEPTOS.Item("61").Capturado = True
                                mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            '50 TOTAL A PAGAR  ITEM: 50=61-CHEQ...
                            If Not mCONCEPTOS.Item("50").Cap1 = 0 Then
                                ' Cap1 is kept as stored, and CHEQ is subtracted from it to give
                                ' the total on each pass.
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf Not mCONCEPTOS.Item("50").Cap2 = 0 Then
                                ' Cap2 and Cap3 are used as they are, without subtracting CHEQ and
                                ' without recording an incidence.
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                            ElseIf Not mCONCEPTOS.Item("50").Cap3 = 0 Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                            Else
                                ' The amount of 61 is stored as Cap1 and marked captured, so a
                                ' later pass takes the Cap1 branch above. Example: 61 = 8000 and
                                ' CHEQ = 3000 give 50 = 5000. CHEQ must already hold its value for
                                ' this period.
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTO As CLS_CONCEPTO
        Try

            For Each _CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, _CONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal Operacion As String)

        Dim _CONCEPTO As CLS_CONCEPTO
        Try
            ' Only perception concepts whose total is still zero are touched; ones already
            ' calculated keep their Total, Exento and Gravado.
            For Each _CONCEPTO In mCONCEPTOS
                If _CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And _CONCEPTO.Total = 0 Then
                    ' A captured concept takes its first non-zero capture in Cap1, Cap2, Cap3
                    ' order; one that is not captured stays at zero.
                    If _CONCEPTO.Capturado Then
                        If Not _CONCEPTO.Cap1 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap1
                        ElseIf Not _CONCEPTO.Cap2 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap2
                        ElseIf Not _CONCEPTO.Cap3 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap3
                        Else
                            _CONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento is reset, and the whole total counts as taxable only when ClaseCon is
                    ' exactly "NORMAL"; any other class leaves Gravado at 0.
                    _CONCEPTO.Exento = 0
                    _CONCEPTO.Gravado = IIf(_CONCEPTO.ClaseCon = "NORMAL", _CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The taxable part, Total minus Exento, goes to PGR1, PGR2 or PGR3 for Reglamento
            ' codes 80, 86 or 79; any other code adds nothing. Example: Total 3000 with Exento 500
            ' under code 80 adds 2500 to PGR1. Because it only adds, those totals keep growing
            ' with each call until something clears them.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal AplicaSaldos As Boolean,
                                          ByVal Operacion As String)

        '15 julio 2015, Saldos debe iniciar con total en Cero, ya que durante la nómina ordinaria, se incluye automáticamente en nóminas
        'extraordinarias. Ver pagos anticipados.
        '04/02/2020 Se cierra ciclo para calcular cuando son captutacos!

        Dim _CONCEPTO As CLS_CONCEPTO

        Try
            For Each _CONCEPTO In mCONCEPTOS
                ' Every deduction is handled; captured ones take the first non-zero capture in
                ' Cap1, Cap2, Cap3 order, or zero.
                If _CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If _CONCEPTO.Capturado Then
                        If Not _CONCEPTO.Cap1 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap1
                        ElseIf Not _CONCEPTO.Cap2 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap2
                        ElseIf Not _CONCEPTO.Cap3 = 0 Then
                            _CONCEPTO.Total = _CONCEPTO.Cap3
                        Else
                            _CONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions only change when AplicaSaldos is true and the
                        ' concept keeps a balance, in which case fnCALCULaSALDoCONCEPTo works from
                        ' mSALDOS and Operacion. Otherwise their Total stays as it was.
                        If AplicaSaldos Then
                            If _CONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(_CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are neither exempt nor taxable, so both parts are zeroed for each
                    ' of them.
                    _CONCEPTO.Exento = 0
                    _CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim DIAS As Integer
        Dim ULTIMO_ANIVERSARIO As Date
        Dim FECHA As String

        ' The result is the latest anniversary of FechaIngreso strictly before today, with the
        ' time of day dropped.
        Dim IngresoMes As Integer = FechaIngreso.Month
        Dim IngresoDia As Integer = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February in a non-leap year, because that date cannot
        ' be parsed there.
        If IngresoMes = 2 And IngresoDia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                FECHA = CStr(IngresoDia - 1) + "/" + CStr(IngresoMes) + "/" + Date.Now.Year.ToString
            Else
                FECHA = CStr(IngresoDia) + "/" + CStr(IngresoMes) + "/" + Date.Now.Year.ToString
            End If
        Else
            FECHA = CStr(IngresoDia) + "/" + CStr(IngresoMes) + "/" + Date.Now.Year.ToString
        End If
        ' The string is built day/month/year and parsed with that exact pattern, whatever the
        ' current culture.
        ULTIMO_ANIVERSARIO = Date.ParseExact(FECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts day boundaries, so an anniversary falling today gives 0 and a
        ' later one a negative count; in both cases the previous year's date is returned.
        DIAS = DateDiff(DateInterval.Day, ULTIMO_ANIVERSARIO, Date.Now)
        If DIAS > 0 Then
            Return ULTIMO_ANIVERSARIO
        Else
            If IngresoMes = 2 And IngresoDia = 29 Then
                ' The same leap-year rule is applied to the previous year.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    FECHA = CStr(IngresoDia - 1) + "/" + CStr(IngresoMes) + "/" + CStr(Date.Now.Year - 1)
                Else
                    FECHA = CStr(IngresoDia) + "/" + CStr(IngresoMes) + "/" + CStr(Date.Now.Year - 1)
                End If
            Else
                FECHA = CStr(IngresoDia) + "/" + CStr(IngresoMes) + "/" + CStr(Date.Now.Year - 1)
            End If

            Return Date.ParseExact(FECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
