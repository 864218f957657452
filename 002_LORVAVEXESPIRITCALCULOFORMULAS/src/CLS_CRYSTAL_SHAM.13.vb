' Payroll formulas that read and rewrite the Total of concepts held in a collection keyed by
' concept code, given a worker and a period. The public c_ functions depend on each other's
' results: PERC and DEDU must be totalled before any net-pay function subtracts them, and EXEN
' must be filled before its deductible split. Each function catches its own exceptions and shows
' them in a message box, so a failure leaves the collection only partly updated. The protected
' helpers settle perception and deduction totals from captured amounts and add taxable amounts to
' PGR1–PGR3. fnUltimoAniversario is a separate date helper.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Minetra.ClsFunciones
Imports LORVAVEX.CFunciones
Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both accumulators are reset first, so repeated runs over the same collection do not
            ' double the sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only type P concepts flagged Totaliza add to PERC. NOGR gathers class AJUSTE
                ' perceptions whether or not they are flagged Totaliza.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & EX.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Like PERC, this is reset before summing. It must run before the net-pay functions,
            ' which subtract it.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & EX.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nTOTAL As Double
                ' Net pay is perceptions minus deductions. For example, PERC 5000 and DEDU 1200
                ' give 3800.
                nTOTAL = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0 'NO SE CALCULA AL MOMENTO DE GENERAR LA NOMINA ELECTRONICA
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' Only one of TARJ, CHEQ or TOTA receives the net, chosen by the trimmed,
                ' upper-cased payment type. Any other payment type leaves all three at zero.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = nTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = nTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = nTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nTOTAL As Double
                nTOTAL = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only when there are deductions. If DEDU is zero, SGIRO
                ' keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    Dim ret As Integer
                    ret = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, nTOTAL, mPERIODO.Clave.Trim)
                    ' A negative net is stored as a positive overdraft. For example, PERC 1000 and
                    ' DEDU 1500 give -500 and SGIRO 500, and the payment concept still receives
                    ' -500.
                    If nTOTAL < 0 Then
                        Dim nTOTAL_SGIRO As Double
                        nTOTAL_SGIRO = nTOTAL * -1
                        .Item("SGIRO").Total = nTOTAL_SGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0 'NO SE CALCULA AL MOMENTO DE GENERAR LA NOMINA ELECTRONICA
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = nTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = nTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = nTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payments are handled here, and other payment types leave CHEQ1
            ' untouched. It subtracts four specific concepts from PERC rather than the whole DEDU.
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
        Try
            ' Only cash payments get TOTA. It repeats the net-pay subtraction, so PERC and DEDU
            ' must already be current.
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
        Try
            Dim nEXEN As Double
            nEXEN = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' In VB, And binds tighter than Or. Concept 49 therefore adds its Exento even when
                ' it is not a perception or its total is zero.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    nEXEN += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = nEXEN
        Catch EX As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EX.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A non-zero FactorSubcidio counts as True. When it is zero, EXDED and EXNDE are
                ' not rewritten and keep earlier values.
                If gPARAMS02.FactorSubcidio Then
                    Dim nEXDED As Double
                    Dim nEXNDE As Double

                    Dim nFACTOR_SUBCIDIO As Double
                    ' The parameter is a percentage. For example, a factor of 40 on an EXEN of
                    ' 1000 gives EXDED 400 and EXNDE 600.
                    nFACTOR_SUBCIDIO = gPARAMS02.FactorSubcidio / 100

                    nEXDED = .Item("EXEN").Total * nFACTOR_SUBCIDIO
                    nEXNDE = .Item("EXEN").Total - nEXDED

                    .Item("EXDED").Total = nEXDED

                    .Item("EXNDE").Total = nEXNDE
                End If
            End With


        Catch EX As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EX.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reglamento holds a character code; codes other than P, V or O are left out of every
            ' base, and the three totals are overwritten.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EX.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nCLAVE_CONCEPTO As String
            ' All three accumulators are reset so a rerun starts from zero.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma anchors the key at its end. For example, the list "01, 02"
                ' becomes ",01,02,", so key 0 searches ",0," and finds nothing.
                nCLAVE_CONCEPTO = mCONCEPTO.Clave.Trim & ","

                ' Each key is matched as a whole entry of Conceptos2pSn. A non-zero
                ' InStr position counts as True. The rate is applied per concept. For example, a
                ' rate of 0.02 on 10000 adds 200 to 2%SN and 10000 to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & nCLAVE_CONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += (mCONCEPTO.Total)
                End If

                ' ConceptosIETU is also matched on whole entries. Any listed key adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += (mCONCEPTO.Total)
                End If

            Next
        Catch EX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & EX.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Disability and absence day counts are copied from the worker into their own
            ' concepts.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payments both zero CHEQ. Every other payment type, including an
            ' unrecognised one, zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If


        Catch EX As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & EX.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim nDAYS_IN_MONTH As Integer
            Dim nDEPOSITO_EXTRANJERO As Double

            nDAYS_IN_MONTH = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            nDEPOSITO_EXTRANJERO = oCONCEPTOS("50").Total

            ' Nothing happens unless 01A has a captured amount in at least one of its three slots.
            If oCONCEPTOS("01A").Cap1 <> 0 Or oCONCEPTOS("01A").Cap2 <> 0 Or oCONCEPTOS("01A").Cap3 <> 0 Then

                Dim nTOTAL_EN_PESOS As Double

                'EN DLLS +TC
                If oCONCEPTOS("01A").Cap1 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    nTOTAL_EN_PESOS = oCONCEPTOS("01A").Total / 2

                    'EN pesos
                ElseIf oCONCEPTOS("01A").Cap3 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap3
                    nTOTAL_EN_PESOS = oCONCEPTOS("01A").Total / 2
                End If

                ' The first non-zero capture of 61 wins. Otherwise 61 is half of 01A minus 65A,
                ' for example 10000 − 1500 = 8500.
                If oCONCEPTOS("61").Cap1 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap1
                ElseIf oCONCEPTOS("61").Cap2 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap2
                ElseIf oCONCEPTOS("61").Cap3 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap3
                Else
                    oCONCEPTOS("61").Total = nTOTAL_EN_PESOS - oCONCEPTOS("65A").Total
                    ' The derived amount is written back as Cap1 and marked captured. A later run
                    ' therefore takes the Cap1 branch and reuses this amount instead of
                    ' recomputing it.
                    oCONCEPTOS("61").Cap1 = oCONCEPTOS("61").Total
                    oCONCEPTOS("61").Capturado = True
                    oCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' A Cap1 on 50 is reduced by the current CHEQ total. For example, 8500 with CHEQ
                ' 3000 leaves 5500. Cap2 and Cap3 are taken without that reduction.
                If oCONCEPTOS("50").Cap1 <> 0 Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1 - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
                ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
                Else
                    ' With no capture, 50 takes 61's total as its Cap1 and then has CHEQ
                    ' subtracted. The stored Cap1 sends later runs through the first branch above.
                    oCONCEPTOS("50").Cap1 = oCONCEPTOS("61").Total
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1 - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                'EVALUA NORMALES EXTRA
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then

                        ' A captured concept takes its first non-zero capture slot, checked in the
                        ' order Cap1, Cap2, Cap3, or zero if all are empty.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If

                    mCONCEPTO.Exento = 0
                    ' The whole total counts as taxable only when ClaseCon is exactly "NORMAL",
                    ' with no trimming or case folding. Any other class gets zero Gravado.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next
        Catch EX As Exception
            MessageBox.Show("fnAplicaPercepciones : " & EX.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case "P"
                    ' The taxable part is total minus exempt, for example 3000 − 500 adds 2500.
                    ' This only accumulates, so the caller must reset PGR1–PGR3 first.
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case "V"
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case "O"
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch EX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & EX.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                'EVALUA NORMALES EXTRA
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then

                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions are passed to fnCALCULaSALDoCONCEPTo only when
                        ' balances are requested and the concept carries a balance. Otherwise
                        ' their total is left as it is.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions never carry exempt or taxable amounts, so both are cleared on
                    ' every pass.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & EX.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFecha As String
        Dim mNewDAY, mMES As Integer
        Dim mDiasTrabajador As Integer
        Dim objDate As Date

        mMES = FechaIngreso.Month
        mNewDAY = FechaIngreso.Day
        ' In a non-leap current year, a February 29 start date becomes February 28 so the date
        ' string can be parsed.
        Dim es29feb As Boolean = mMES = 2 And mNewDAY = 29 AndAlso Not System.DateTime.IsLeapYear(Date.Now.Year)
        If es29feb Then
            mFecha = CStr(mNewDAY - 1) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
        Else
            ' The string is built day first, then month, then the current year, for
            ' Convert.ToDateTime to parse.
            mFecha = CStr(mNewDAY) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
        End If

        objDate = Convert.ToDateTime(mFecha)

        mDiasTrabajador = DateDiff(DateInterval.Day, objDate, Date.Now())

        ' A positive day count means this year's anniversary has already passed, so it is
        ' returned. Otherwise the same day in the previous year is built.
        If mDiasTrabajador > 0 Then Return objDate
        ' The leap-year check is repeated for the previous year because that year is the one now
        ' being built.
        es29feb = mMES = 2 And mNewDAY = 29 AndAlso Not System.DateTime.IsLeapYear(Date.Now.Year - 1)
        If es29feb Then
            mFecha = CStr(mNewDAY - 1) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
        Else
            mFecha = CStr(mNewDAY) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
        End If
        objDate = Convert.ToDateTime(mFecha)

        Return objDate
    End Function
End Class
