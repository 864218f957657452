' Computes one worker's payroll summary amounts for a period. It reads and writes the Total of
' entries in a shared concept collection that is keyed by string codes. The c_ functions depend on
' each other's results: PERC and DEDU feed the net pay split into TARJ, CHEQ or TOTA, EXEN feeds
' EXDED and EXNDE, and CHEQ feeds 50, so they must run in that order. The protected helpers fill
' concept totals from captured values before those sums run, and fnUltimoAniversario is a
' standalone date helper. Each routine catches its own exceptions and shows them in a message box,
' so a failure leaves its remaining totals as they were.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO



    ''' <summary>
    ''' Rebuilds two sums over every type "P" concept: PERC adds those flagged Totaliza, and NOGR
    ''' adds those whose ClaseCon is "AJUSTE". A concept meeting both tests counts in both sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Asignación de percepciones y exento de percepciones
            ' La diferencia radica en que las percepciones toman en cuenta el ajuste al salario minimo mensual
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Both sums are zeroed first because the loop only adds, so a second run would
            ' otherwise double them.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' VB's And evaluates both sides, so TipoConcepto and Totaliza are both read for
                ' every concept.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of every type "D" concept flagged Totaliza, zeroing it first so
    ''' reruns do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Puts the net pay, PERC minus DEDU, into the concept that matches the worker's payment type
    ''' and zeroes the other two. The type is trimmed and upper-cased before comparing, so " cheque"
    ''' matches "CHEQUE". For example, PERC 5000 and DEDU 1200 with type CHEQUE give CHEQ 3800, TARJ
    ''' 0 and TOTA 0. A payment type outside the three leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' PERC and DEDU must already be computed by c_PERC_PERCEPCIONES_ and
                ' c_DEDU_DEDUCCIONES_, or a stale net is distributed.
                Dim mTotalNomina As Double = .Item("PERC").Total - .Item("DEDU").Total


                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = mTotalNomina
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotalNomina
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotalNomina
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same as c_CHEQ_NOMINA_ELECTRONICA_, but first handles overdraft through
    ''' CLS_CONCEPTO.CreaSobreGiro and the SGIRO concept. The net passed on to the payment concept
    ''' may still be negative.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mTotalNomina As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' SGIRO is only touched when there are deductions; with DEDU at zero it keeps
                ' whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    Dim mCreaConceptoSgiro As Int32 = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim() _
                                                                           , mPERIODO.SecuenciaActual _
                                                                           , mTotalNomina _
                                                                           , mPERIODO.Clave.Trim())
                    ' A negative net is stored in SGIRO as a positive amount. For example, PERC
                    ' 1000 and DEDU 1250 give a net of -250, so SGIRO becomes 250 and the payment
                    ' concept gets -250.
                    If mTotalNomina < 0 Then
                        Dim mTotalNomina_x_1 As Double = mTotalNomina * -1
                        .Item("SGIRO").Total = mTotalNomina_x_1
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = mTotalNomina
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotalNomina
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotalNomina
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and
    ''' REDO. For any other payment type CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    ' For example, PERC 8000 with 51 at 500, 59 at 300, 65 at 200 and REDO at 0
                    ' gives CHEQ1 7000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - _
                                           (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only when the worker is paid in cash. For other payment types
    ''' TOTA is not touched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento part of qualifying concepts into EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotalExento As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test reads as (type "P" with a nonzero total)
                ' or key "49". Concept 49 therefore counts whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim() = "49" Then
                    mTotalExento += mCONCEPTO.Exento
                End If
            Next

            ' EXEN is assigned outright rather than added to, so no prior reset is needed.
            mCONCEPTOS.Item("EXEN").Total = mTotalExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into deductible and non-deductible parts, using FactorSubcidio as a percentage.
    ''' For example, factor 40 and EXEN 1000 give EXDED 400 and EXNDE 600. When the factor is zero,
    ''' EXDED and EXNDE keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim mPorcentajeDED As Double = (gPARAMS02.FactorSubcidio / 100)
                    ' EXEN must be computed first by c_EXEN_EXENTOS_NOMINA_.
                    Dim mExentoDeduc As Double = .Item("EXEN").Total * mPorcentajeDED
                    Dim mExentoNoDeduc As Double = .Item("EXEN").Total - mExentoDeduc
                    .Item("EXDED").Total = mExentoDeduc
                    .Item("EXNDE").Total = mExentoNoDeduc

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the Gravado amounts of all concepts by Reglamento into PGR1 ("P"), PGR2 ("V") and
    ''' PGR3 ("O"); other Reglamento values are ignored. The three totals are overwritten, unlike
    ''' fnREGLAMENTO_IMPUESTOS, which adds to them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTotalGR1 As Double = 0
            Dim mTotalGR2 As Double = 0
            Dim mTotalGR3 As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case "P" : mTotalGR1 += mCONCEPTO.Gravado
                    Case "V" : mTotalGR2 += mCONCEPTO.Gravado
                    Case "O" : mTotalGR3 += mCONCEPTO.Gravado
                End Select
            Next

            With mCONCEPTOS
                .Item("PGR1").Total = mTotalGR1
                .Item("PGR2").Total = mTotalGR2
                .Item("PGR3").Total = mTotalGR3
            End With

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds three figures. 2%SN is the tax on listed earnings, B2%N is its base, and BIETU is the
    ''' sum of concepts listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mClaveConcepto As String
            Dim mCONCEPTO As CLS_CONCEPTO

            ' All three figures are zeroed before the loop, since it only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                mClaveConcepto = mCONCEPTO.Clave.Trim() & ","
                ' The key, wrapped in commas, is searched in the comma-wrapped list without
                ' spaces, so only a whole key matches, the last one included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClaveConcepto) > 0 And _
                    mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The parameter is used directly as a multiplier, unlike FactorSubcidio, which
                    ' is divided by 100. For example, a concept total of 1000 with a multiplier of
                    ' 0.02 adds 20 here and 1000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' The key is matched as a whole comma-delimited entry, and it ignores type and
                ' Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes CHEQ
    ''' for card or cheque payment and TOTA for every other payment type, including unrecognised
    ''' ones.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when any capture of 01A is nonzero. It sets 01A, then derives 61 from half of 01A,
    ''' then 50 from 61 minus CHEQ. Each concept takes its first nonzero capture before any derived
    ''' default applies.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotal61 As Double
            With mCONCEPTOS
                Dim mTotalDias As Int32 = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), _
                                                        DateAndTime.Month(mPERIODO.FechaInicial))

                Dim mTotalNomina As Double = .Item("50").Total

                ' Cap1 takes precedence over Cap2, and Cap2 over Cap3, when setting 01A.Total and
                ' mTotal61.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or _
                   .Item("01A").Cap3 <> 0 Then

                    If .Item("01A").Cap1 <> 0 Then
                        ' Only Cap1 is multiplied by the exchange rate; Cap2 or Cap3 is taken as an
                        ' amount already converted. For example, Cap1 100 with TipoCambio 20 gives 2000,
                        ' and mTotal61 is 1000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                    End If
                    ' Half of the 01A total is the base for concept 61.
                    mTotal61 = .Item("01A").Total / 2

                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' The default is half of 01A minus 65A. It is stored in Cap1 and marked
                        ' Capturado with an incidence recorded, so later runs take the Cap1
                        ' branch. For example, 01A at 2000 and 65A at 200 give 61 and Cap1 both
                        ' 800.
                        .Item("61").Total = mTotal61 - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 holds the amount before CHEQ (the default below stores 61 there)
                        ' and the total is Cap1 minus CHEQ, so a rerun subtracts CHEQ once. CHEQ
                        ' must be computed before this runs.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' For example, 61 at 1000 and CHEQ at 300 give 50 as 700.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim()) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For type "P" concepts whose Total is still zero, fills the total from the first nonzero
    ''' capture when the concept is Capturado. It then resets Exento to 0. Gravado is set to the
    ''' full total only when ClaseCon is exactly "NORMAL", and to 0 otherwise. Concepts that already
    ''' have a nonzero total are skipped entirely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         , ByVal Operacion As String)

        ' Asignación de percepciones y exento de percepciones
        ' La diferencia radica en que las percepciones toman en cuenta el ajuste al salario minimo mensual
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "P" And mCONCEPTO.Total = 0 Then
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
                    End If
                    mCONCEPTO.Exento = 0
                    ' The comparison is exact and untrimmed, so only ClaseCon equal to "NORMAL"
                    ' makes the total taxable.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to the PGR bucket chosen by its
    ''' Reglamento. For example, Total 1000 with Exento 300 adds 700. Because it accumulates, the
    ''' caller must reset the PGR totals before the first call.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case "P" : mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case "V" : mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case "O" : mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every type "D" concept, whatever its current total. Captured concepts take their
    ''' first nonzero capture, or zero if none. Uncaptured ones that manage a balance are passed to
    ''' fnCALCULaSALDoCONCEPTo when AplicaSaldos is set. Every deduction ends with Exento and
    ''' Gravado at zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                 , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                 , ByVal AplicaSaldos As Boolean _
                                                 , ByVal Operacion As String)

        ' Asignación de deducciones y cantidades a cuenta
        '  La diferencia radica en el tratamiento que se da a cada una
        ' las cantidades a cuenta se evaluan vs el neto del trabajador las deducciones no
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    ' Unlike fnAplicaPercepciones, this does not check for a zero total first, so
                    ' captured deductions are re-read on every run.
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that is strictly before today. This is either
    ''' this year's date, if it has already passed, or last year's. A February 29 date falls on
    ''' February 28 in non-leap years.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day
        ' The result is an Integer used as a Boolean, where 1 means the date is February 29 and
        ' the current year has no such day.
        Dim mChecaBisiesto As Integer = If(mMes = 2 And mDia = 29 And Not DateTime.IsLeapYear(Date.Now.Year), 1, 0)
        Dim mFechaCompleta As String
        Dim mUltimoAniversario As Date
        Dim Dias As Integer

        If mChecaBisiesto Then
            ' Taking a day off moves February 29 to February 28.
            mFechaCompleta = (CInt(mDia) - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
        Else
            mFechaCompleta = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If
        ' The string is parsed as day/month/year whatever the current culture.
        mUltimoAniversario = DateTime.ParseExact(mFechaCompleta, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' A whole-day count from midnight of the anniversary to now. An anniversary falling today
        ' gives 0, so last year's date is returned. For example, with an entry date of 15/3 and
        ' today 20/3 this returns this year's 15/3, while today being 15/3 returns last year's.
        Dias = DateDiff(DateInterval.Day, mUltimoAniversario, Date.Now)

        If Dias > 0 Then
            Return mUltimoAniversario
        Else
            ' The leap-year check is repeated for the previous year, since that year can differ
            ' from the current one.
            Dim mChecaBisiestoAnterior As Integer = If(mMes = 2 And mDia = 29 And Not DateTime.IsLeapYear(Date.Now.Year - 1), 1, 0)
            If mChecaBisiestoAnterior Then
                mFechaCompleta = (CInt(mDia) - 1) & "/" & mMes & "/" & (Date.Now.Year - 1)
            Else
                mFechaCompleta = mDia & "/" & mMes & "/" & (Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(mFechaCompleta, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
