' Computes a worker's payroll summary concepts for one period, each held in a concept collection
' keyed by string codes. Most c_ functions read the totals of other concepts and write their
' results back into the same collection, so they must run in order: DEDU before the CHEQ/TOTA
' functions, EXEN before c_EXEN_DEDUCIBLE_, and CHEQ before c_01A_DIVISAS_EXTRANJERAS_. The
' protected routines fill perception and deduction totals from captured values Cap1, Cap2 and
' Cap3, checked in that order, or from balances. Every routine catches its own exceptions and
' shows them in a message box, so a failure leaves the collection partly updated and does not stop
' the run.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


#Region "Formulas Del Sistema€"

    'Deducciones
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' DEDU is reset first so that repeated runs do not accumulate; it then receives the
            ' sum of every type "D" concept flagged Totaliza.
            mCONCEPTOS("DEDU").Total = 0
            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                If nCon.TipoConcepto.Trim = "D" And nCon.Totaliza Then mCONCEPTOS("DEDU").Total += nCon.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is PERC minus DEDU, so both must already hold this period's totals.
                Dim NETAGRAV As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' CHEQ, TOTA and TARJ were all zeroed above, so only the concept matching the
                ' payment type keeps the net amount. An unrecognised TipoPago leaves all three at
                ' 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETAGRAV
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETAGRAV
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETAGRAV
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim NETAGRAV As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft step runs only when DEDU is nonzero. CreaSobreGiro receives the
                ' net amount even when it is positive.
                If Not .Item("DEDU").Total = 0 Then
                    Dim Sobregiro As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NETAGRAV, mPERIODO.Clave.Trim)
                    ' SGIRO holds the overdraft as a positive amount: PERC 1000 and DEDU 1200 give
                    ' a net of -200 and SGIRO 200. The payment concept below still receives -200.
                    If NETAGRAV < 0 Then
                        Dim SobreGiroMontoPositivo = NETAGRAV * (-1)
                        .Item("SGIRO").Total = CDbl(SobreGiroMontoPositivo)
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' The payment split is the same as in c_CHEQ_NOMINA_ELECTRONICA_, done after the
                ' overdraft step.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETAGRAV
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETAGRAV
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETAGRAV
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Applies only to card or cheque payment. CHEQ1 subtracts concepts 51, 59, 65
                    ' and REDO from PERC rather than using DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For cash payment only, TOTA is set to PERC minus DEDU. Other payment types leave
            ' TOTA as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nVariable As Double = 0
            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test reads (type "P" with a nonzero total) or
                ' key "49". Key 49 adds its Exento whatever its type or total.
                If nCon.TipoConcepto.Trim = "P" And nCon.Total <> 0 Or nCon.Clave.Trim = "49" Then
                    nVariable += nCon.Exento
                End If
            Next
            ' EXEN is overwritten rather than added to, so the function can be run again.
            mCONCEPTOS("EXEN").Total = nVariable
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE keep their earlier values. Example: factor
                ' 30 and EXEN 500 give EXDED 150 and EXNDE 350.
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim ExentoDeducible As Double = .Item("EXEN").Total * Factor
                    Dim ExentoSobreG As Double = .Item("EXEN").Total - ExentoDeducible
                    .Item("EXDED").Total = ExentoDeducible
                    .Item("EXNDE").Total = ExentoSobreG
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PGR1 As Double = 0, PGR2 As Double = 0, PGR3 As Double = 0
            For Each nPERC As CLS_CONCEPTO In mCONCEPTOS
                ' Only Reglamento 80, 86 and 79 are summed, into PGR1, PGR2 and PGR3 respectively.
                ' Other concepts are ignored.
                Select Case nPERC.Reglamento
                    Case Is = 80 : PGR1 = PGR1 + nPERC.Gravado
                    Case Is = 86 : PGR2 = PGR2 + nPERC.Gravado
                    Case Is = 79 : PGR3 = PGR3 + nPERC.Gravado
                End Select
            Next
            ' The three totals are overwritten, replacing anything fnREGLAMENTO_IMPUESTOS added to
            ' them earlier.
            mCONCEPTOS("PGR1").Total = PGR1
            mCONCEPTOS("PGR2").Total = PGR2
            mCONCEPTOS("PGR3").Total = PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All three result concepts are reset so that each run starts from zero.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                ' The commas on both sides limit the match to a whole key of the parameter list,
                ' the first and last included.
                Dim nClave As String = "," + nCon.Clave.Trim + ","
                ' InStr returns a position, and And combines it bitwise with the Boolean tests as
                ' -1 or 0, so any nonzero position counts as a match. Spaces are removed from the
                ' parameter list and it is wrapped in commas. Example: a matching total of 1000
                ' adds 1000 to B2%N and 1000 times _2PorcientoSobreNomina to 2%SN.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", nClave) And nCon.TipoConcepto.Trim = "P" And nCon.Total <> 0 And nCon.Totaliza Then
                    mCONCEPTOS("2%SN").Total += nCon.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += nCon.Total
                End If

                ' The IETU base takes every concept listed in ConceptosIETU, whatever its type,
                ' total or Totaliza flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & nCon.Clave.Trim & ",") <> 0 Then mCONCEPTOS("BIETU").Total += nCon.Total

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies the worker's incapacity, vacation and absence day counts into concepts so
            ' that they appear with the payroll.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Zeroes CHEQ for card or cheque payment and TOTA for any other type. TARJ is left
            ' untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            With mCONCEPTOS
                Dim DineroDisponible As Double = .Item("50").Total
                ' Runs only when 01A has at least one captured amount. With only Cap2 set, neither
                ' branch below matches, so 01A's total stays as it was and MontoBase stays 0.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    Dim MontoBase As Double = 0
                    'El siguiente defecto debe ser como base a montos de la captura
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is converted at the parameter exchange rate, and half of the result
                        ' becomes the base. Example: Cap1 100 at a rate of 20 gives 01A = 2000 and
                        ' MontoBase = 1000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        MontoBase = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        MontoBase = .Item("01A").Total / 2
                    End If

                    ' Concept 61 takes the first nonzero captured amount. Otherwise it is derived
                    ' as MontoBase minus 65A and recorded as a captured incidence for the worker.
                    If Not .Item("61").Cap1 = 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf Not .Item("61").Cap2 = 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf Not .Item("61").Cap3 = 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = MontoBase - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If Not .Item("50").Cap1 = 0 Then
                        ' The total is Cap1 net of CHEQ, so CHEQ must be
                        ' final before this runs.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf Not .Item("50").Cap2 = 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf Not .Item("50").Cap3 = 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With nothing captured, 50 is seeded from 61, so 61 must be resolved
                        ' first. Example: 61 = 1000 and CHEQ = 300 give 50 = 700.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike c_DOS_POR_CIENTO_SN_, this InStr has no comma delimiters, so a key
                ' matches anywhere inside the list text.
                If InStr(gPARAMS02.ConceptosIETU, nCon.Clave.Trim) <> 0 Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                  ByVal Operacion As String)
        Try

            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                ' Only perceptions whose total is still 0 are filled, so totals set earlier by
                ' formulas are kept.
                If nCon.TipoConcepto.Trim.ToUpper = "P" And nCon.Total = 0 Then
                    ' Captured amounts take priority in the order Cap1, Cap2, Cap3. An uncaptured
                    ' concept stays at 0.
                    If nCon.Capturado Then
                        If Not nCon.Cap1 = 0 Then
                            nCon.Total = nCon.Cap1
                        ElseIf Not nCon.Cap2 = 0 Then
                            nCon.Total = nCon.Cap2
                        ElseIf Not nCon.Cap3 = 0 Then
                            nCon.Total = nCon.Cap3
                        Else
                            nCon.Total = 0
                        End If
                    End If
                    ' Every zero-total perception restarts as fully taxable when ClaseCon is
                    ' exactly "NORMAL" and as not taxable otherwise; the comparison does not trim
                    ' or change case.
                    nCon.Exento = 0
                    nCon.Gravado = IIf(nCon.ClaseCon = "NORMAL", nCon.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of a single concept to PGR1, PGR2 or PGR3
    ''' according to its Reglamento. Unlike c_PGR1_PERCEPCION_GRAVADA_, it accumulates rather than
    ''' overwrites.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case Is = 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Is = 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Is = 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal AplicaSaldos As Boolean,
                                        ByVal Operacion As String)
        Try


            For Each nCon As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every type "D" concept is recalculated whatever its current
                ' total.
                If nCon.TipoConcepto.Trim.ToUpper = "D" Then
                    If nCon.Capturado Then
                        If Not nCon.Cap1 = 0 Then
                            nCon.Total = nCon.Cap1
                        ElseIf Not nCon.Cap2 = 0 Then
                            nCon.Total = nCon.Cap2
                        ElseIf Not nCon.Cap3 = 0 Then
                            nCon.Total = nCon.Cap3
                        Else
                            nCon.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions change only when AplicaSaldos is set and the
                        ' concept handles a balance. Otherwise their current total is kept.
                        If AplicaSaldos Then
                            If nCon.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(nCon, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions never carry exempt or taxable amounts.
                    nCon.Exento = 0
                    nCon.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before now. Despite their
    ''' names, DDel holds the month and MDel holds the day.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        Dim x As String, dtUl As DateTime, nDiferencia As Integer
        Dim DDel As Integer = FechaIngreso.Month, MDel As Integer = FechaIngreso.Day
        ' An entry on 29 February falls back to 28 February in non-leap years, so the date string
        ' stays valid.
        Dim BisExc As Integer = If(((DDel = 2 And MDel = 29) AndAlso (Not DateTime.IsLeapYear(Date.Now.Year))), 1, 0)
        If BisExc Then
            ' The string is built as day/month/year, and Convert.ToDateTime reads it using the
            ' current culture's date format.
            x = (MDel - 1) & "/" & DDel & "/" & Date.Now.Year.ToString
        Else
            x = MDel & "/" & DDel & "/" & Date.Now.Year.ToString
        End If

        dtUl = Convert.ToDateTime(x)
        ' DateDiff in days counts only whole days from midnight of the anniversary, so the
        ' anniversary day itself gives 0.
        nDiferencia = Microsoft.VisualBasic.DateAndTime.DateDiff(DateInterval.Day, dtUl, Date.Now)

        ' A positive difference means this year's anniversary has passed. Otherwise, including on
        ' the anniversary day itself, the previous year's date is returned, with its own leap-year
        ' check.
        If nDiferencia > 0 Then
            Return dtUl
        Else
            Dim BisExc2 As Integer = If(((DDel = 2 And MDel = 29) AndAlso (Not DateTime.IsLeapYear(Date.Now.Year - 1))), 1, 0)
            If BisExc2 Then
                x = (MDel - 1) & "/" & DDel & "/" & (Date.Now.Year - 1)
            Else
                x = MDel & "/" & DDel & "/" & (Date.Now.Year - 1)
            End If

            Return Convert.ToDateTime(x)
        End If
    End Function


End Class
