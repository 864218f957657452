' Payroll formula routines for one worker's concept collection. Each routine reads captured
' amounts (Cap1, then Cap2, then Cap3, in that priority) and global parameters in gPARAMS02, and
' writes totals back into named concepts of the same collection, so results pass between routines
' only through those concepts. Order matters: c_01A_DIVISAS_EXTRANJERAS_ reads 65A and CHEQ, so
' those must already be set, and fnAplicaPercepciones fills only perceptions whose total is still
' zero, which leaves earlier computed ones intact. Every routine catches its own exceptions, shows
' the message in a box and returns normally, so a missing concept key stops that routine partway
' without stopping the caller.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds the payroll-tax figures. 2%SN gets each listed perception total times
    ''' _2PorcientoSobreNomina, B2%N gets the base, and BIETU sums the perceptions in the IETU list.
    ''' For example, listed totals 1000 and 500 with a rate of 0.02 give 2%SN = 30 and B2%N = 1500.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three accumulators are zeroed first because the loop only adds to them; a second
            ' call without this would double them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim C As CLS_CONCEPTO
            Dim Concepto As String
            Dim ArmaConcepto As Boolean

            For Each C In mCONCEPTOS
                ' Key and list are wrapped in commas, so only a whole listed key matches: key
                ' "1" matches neither "10" nor "11".
                Concepto = "," & C.Clave.Trim & ","

                ' InStr gives a position, not a Boolean. Combined with And against True (-1), it
                ' keeps that position, which is nonzero only when the key is listed and every
                ' other condition holds. Spaces are stripped from the parameter list, so "1, 2"
                ' behaves like "1,2".
                ArmaConcepto = InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Concepto) _
                                And (C.TipoConcepto.Trim = "P") _
                                And (C.Total <> 0) _
                                And (C.Totaliza)

                If ArmaConcepto Then
                    mCONCEPTOS("2%SN").Total += (C.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += C.Total
                End If

                ' Here the key is searched the same way and only perceptions count, with no
                ' zero-total filter.
                ArmaConcepto = (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", Concepto) <> 0) _
                                And (C.TipoConcepto.Trim = "P")

                If ArmaConcepto Then
                    mCONCEPTOS("BIETU").Total += C.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Day counts are copied straight from the worker record so later formulas can read
            ' them as concept totals.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The payment type is compared trimmed and upper-cased, so " tarjeta " also matches.
            ' Card or cheque payment zeroes CHEQ, and any other type zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Converts the foreign-currency capture on 01A and derives concepts 61 and 50 from it, each
    ''' concept taking its first nonzero capture before any computed value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mPeriodoActual As CLS_PERIODO = mPERIODO
                Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
                Dim Resultado As Double = 0
                Dim ImporteDiario As Double = 0

                Resultado = mConcepto("50").Total

                ' Nothing changes unless some capture on 01A is nonzero. A capture only in Cap2
                ' is taken as is.
                If (mConcepto("01A").Cap1 <> 0) Or (mConcepto("01A").Cap2 <> 0) Or (mConcepto("01A").Cap3 <> 0) Then

                    If mConcepto("01A").Cap1 <> 0 Then
                        ' Only Cap1 is treated as foreign currency and multiplied by TipoCambio;
                        ' Cap1 of 100 at a rate of 20 gives 2000.
                        mConcepto("01A").Total = mConcepto("01A").Cap1 * (gPARAMS02.TipoCambio)
                    ElseIf (mConcepto("01A").Cap2 <> 0) Then
                        mConcepto("01A").Total = mConcepto("01A").Cap2
                    ElseIf (mConcepto("01A").Cap3 <> 0) Then
                        mConcepto("01A").Total = mConcepto("01A").Cap3
                    End If
                    ' Half of the 01A total: 2000 gives 1000.
                    ImporteDiario = mConcepto("01A").Total / 2

                    'Complemento
                    If (mConcepto("61").Cap1 <> 0) Then
                        mConcepto("61").Total = mConcepto("61").Cap1
                    ElseIf (mConcepto("61").Cap2 <> 0) Then
                        mConcepto("61").Total = mConcepto("61").Cap2
                    ElseIf (mConcepto("61").Cap3 <> 0) Then
                        mConcepto("61").Total = mConcepto("61").Cap3
                    Else
                        ' With no capture, 61 is the half amount minus 65A (1000 - 200 = 800). It
                        ' is then stored as a Cap1 capture and recorded as an incidence for the
                        ' worker, so later passes treat it as captured.
                        mConcepto("61").Total = ImporteDiario - mConcepto("65A").Total
                        mConcepto("61").Cap1 = mConcepto("61").Total
                        mConcepto("61").Capturado = True
                        mConcepto("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Concept 50 is handled after 61 because its fallback copies 61's total.
                    If (mConcepto("50").Cap1 <> 0) Then
                        ' Cap1 keeps the captured amount and CHEQ is subtracted only in the total.
                        mConcepto("50").Total = mConcepto("50").Cap1 - mConcepto("CHEQ").Total
                        mConcepto("50").Capturado = True
                        mConcepto("50").InsertIncidencia(mTRABAJADOR.Clave)

                    ElseIf (mConcepto("50").Cap2 <> 0) Then
                        mConcepto("50").Total = mConcepto("50").Cap2
                    ElseIf (mConcepto("50").Cap3 <> 0) Then
                        mConcepto("50").Total = mConcepto("50").Cap3
                    Else


                        ' Continuing the example, Cap1 becomes 800, and with CHEQ at 300 the total
                        ' is 500.
                        mConcepto("50").Cap1 = mConcepto("61").Total
                        mConcepto("50").Total = mConcepto("50").Cap1 - mConcepto("CHEQ").Total
                        mConcepto("50").Capturado = True
                        mConcepto("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            Dim armaConcepto As Boolean

            For Each C In mCONCEPTOS
                ' Unlike c_DOS_POR_CIENTO_SN_, the key is searched as a plain substring of the
                ' list, so key "1" also matches inside "10".
                armaConcepto = (InStr(gPARAMS02.ConceptosIETU, C.Clave.Trim) <> 0)

                If armaConcepto Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------
    ' 9.- Aplicar Percepciones
    ' 13.- FNAplicaSaldoSyDeducciones
    '---------------------------------------------------------------------------------

    'Core
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal Operacion As String)
        Try
            For Each C As CLS_CONCEPTO In mCONCEPTOS
                ' Only perceptions still at zero are filled, so totals set by earlier formulas
                ' survive. A captured concept takes Cap1, else Cap2, else Cap3, else zero.
                If C.TipoConcepto.Trim.ToUpper = "P" And C.Total = 0 Then
                    If C.Capturado Then
                        If C.Cap1 <> 0 Then
                            C.Total = C.Cap1
                        ElseIf (C.Cap2 <> 0) Then
                            C.Total = C.Cap2
                        ElseIf (C.Cap3 <> 0) Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                    ' Every perception reaching here, captured or not, has its exempt part reset.
                    ' It is fully taxable only when ClaseCon is exactly "NORMAL", with no trim or
                    ' case folding; otherwise Gravado is zero.
                    C.Exento = 0
                    C.Gravado = IIf(C.ClaseCon = "NORMAL", C.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    'Core
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part (Total minus Exento) of a concept to PGR1, PGR2 or PGR3
            ' according to its Reglamento code, and ignores other codes. Total 5000, Exento 1200
            ' and code 86 add 3800 to PGR2. It only adds, so calling it twice for the same concept
            ' counts it twice.
            Select Case mCONCEPTO.Reglamento
                Case 80 'Reintegro al Fisco Federal 
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'Pagos por separacion
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79 'Ingresos Acumulables
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    'Core
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Try
            For Each C As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current total. A
                ' captured one is overwritten by its first nonzero capture or zero. An uncaptured
                ' one goes to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept
                ' handles a balance; otherwise its total is left as is.
                If C.TipoConcepto.Trim.ToUpper = "D" Then
                    If C.Capturado Then
                        If C.Cap1 <> 0 Then
                            C.Total = C.Cap1
                        ElseIf (C.Cap2 <> 0) Then
                            C.Total = C.Cap2
                        ElseIf (C.Cap3 <> 0) Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If C.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(C, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions always leave here with no exempt or taxable amount.
                    C.Exento = 0
                    C.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today, by the system
    ''' clock. Hired on 15 March and run on 1 June, it gives this year's 15 March; run on 1
    ''' February, it gives last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        'Core Rev.31
        Dim vCadena As String
        Dim varDay As Integer, varMes As Integer, VarAnio As Integer
        Dim inDayCot As Integer, IM As Integer, IA As Integer
        Dim DateCot As Date
        Dim X As Integer

        IM = FechaIngreso.Month
        IA = FechaIngreso.Day

        ' Negating the Boolean turns True (-1) into 1. It flags a 29 February hire in a non-leap
        ' current year, which is moved to the 28th so the parse cannot fail.
        inDayCot = -(IM = 2 And IA = 29 And Not Date.IsLeapYear(Now.Year))

        'PRIMER CASO

        If inDayCot Then
            ' The string is day/month/year and is parsed with that exact format, independent
            ' of the current culture.
            vCadena = CStr(IA - 1) & "/" & CStr(IM) & "/" & Now.Year.ToString
        Else
            vCadena = CStr(IA) & "/" & CStr(IM) & "/" & Now.Year.ToString
        End If

        DateCot = DateTime.ParseExact(vCadena, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' An anniversary falling today gives 0 days and drops to the previous-year branch.
        X = DateDiff(DateInterval.Day, DateCot, Now)

        If X > 0 Then

            Return DateCot

        Else

            'SEGUNDO CASO
            inDayCot = -(IM = 2 And IA = 29 And Not Date.IsLeapYear(Now.Year - 1))

            ' The same leap-year adjustment, checked against the previous year.
            If inDayCot Then
                vCadena = CStr(IA - 1) & "/" & CStr(IM) & "/" & CStr(Now.Year - 1)
            Else
                vCadena = CStr(IA) & "/" & CStr(IM) & "/" & CStr(Now.Year - 1)
            End If

            Return DateTime.ParseExact(vCadena, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If

    End Function
End Class
