' Payroll formulas for one worker and one period, each reading and writing Total, Cap1 to Cap3 and
' Capturado on concepts in a shared collection keyed by codes such as "PERC", "DEDU", "CHEQ" and
' "TOTA". Several formulas read totals that others here produce, so call order matters: DEDU must
' be summed before the net is split into CHEQ, TARJ or TOTA, and EXEN must be filled before its
' deductible part is taken. Captured values win: the first nonzero of Cap1, Cap2 and Cap3 becomes
' the Total, and a value is computed only when none is captured. The worker's TipoPago, trimmed
' and upper-cased, chooses which pay-out concept gets the net amount. Every routine catches its
' own exceptions and shows them in a message box, so a failure keeps whatever totals were already
' written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' DEDU is zeroed first so a rerun does not pile onto the old sum. The loop then adds
            ' the Total of each type "D" concept flagged Totaliza. Example: totalizing deductions
            ' of 300 and 200, plus a non-totalizing one of 50, give DEDU = 500.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mQUERY As String
        Dim mTABLA As New DataTable

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured CHEQ wins over any computed net. The first nonzero of Cap1, Cap2
                    ' and Cap3 is used. When all three are zero, the last branch sets Total to
                    ' Cap1, which is zero.
                    If .Item("CHEQ").Capturado Then
                        If .Item("CHEQ").Cap1 <> 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap1
                        ElseIf .Item("CHEQ").Cap2 <> 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap2
                        ElseIf .Item("CHEQ").Cap3 <> 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap3
                        ElseIf .Item("CHEQ").Cap1 = 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap1

                        End If
                    Else
                        ' Only card and cheque payments get a computed CHEQ here. For any other
                        ' TipoPago, an uncaptured CHEQ keeps its value.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            ' In a PTU period the worker's key is looked up in dbENC77 through a
                            ' parameterized query. Exactly one row with cve343 = 'NO' sends PERC
                            ' minus DEDU to TOTA instead of CHEQ. Zero rows, or more than one, put
                            ' it in CHEQ.
                            If mPERIODO.IsPtu = True Then
                                mQUERY = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @Clave) and (T.cve343 = 'NO')"
                                ' The Using block closes the connection even when Fill throws, and
                                ' the command gets up to 180 seconds.
                                Using mCNN As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                                mCNN.Open()
                                Dim mCMD As New SqlCommand
                                mCMD.Connection = mCNN
                                mCMD.CommandTimeout = 180
                                mCMD.CommandType = CommandType.Text
                                mCMD.CommandText = mQUERY
                                mCMD.Parameters.AddWithValue("@Clave", mTRABAJADOR.Clave.Trim)
                                Dim mADAP As New SqlDataAdapter(mCMD)
                                mADAP.Fill(mTABLA)
                                If mTABLA.Rows.Count = 1 Then
                                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                                Else
                                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                                End If
                                mCNN.Close()
                                mCMD.Dispose()
                                mTABLA.Dispose()
                                mADAP.Dispose()
                                mCNN.Dispose()
                                End Using
                            Else
                                ' Outside a PTU period, card and cheque workers always get the net
                                ' in CHEQ.
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Net paid in the other currency is PERC minus the totals of concepts 51, 59, 65 and
            ' REDO, for card or cheque payments only. Other pay types leave CHEQ1 as it was.
            ' Example: PERC 10000, 51 = 500, 59 = 300, 65 = 200 and REDO = 0 give CHEQ1 = 9000.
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
            ' Cash payments put PERC minus DEDU in TOTA. Other pay types leave TOTA unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The net is computed once. CHEQ, TOTA and TARJ are then all zeroed so
                        ' that only the one matching TipoPago holds it, and an unrecognised pay
                        ' type leaves all three at zero. Example: PERC 10000, DEDU 2500 and
                        ' TipoPago " tarjeta " give TARJ = 7500, CHEQ = 0 and TOTA = 0.
                        Dim mIMPORT = .Item("PERC").Total - .Item("DEDU").Total
                        .Item("CHEQ").Total = 0
                        .Item("TOTA").Total = 0
                        .Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            .Item("TARJ").Total = mIMPORT
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            .Item("CHEQ").Total = mIMPORT
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = mIMPORT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mEXEN As Double

        Try
            ' Only perceptions (type "P") with a nonzero Total add their Exento. EXEN is assigned,
            ' not added to, so a rerun gives the same result.
            mEXEN = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Then
                    mEXEN += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mEXDED, mEXNDE As Double

        Try
            With mCONCEPTOS
                ' FactorSubcidio is read as a percentage that splits EXEN into a deductible part
                ' and the rest. Example: a factor of 30 and EXEN 1000 give EXDED = 300 and EXNDE =
                ' 700. With a factor of 0, both concepts keep their previous totals.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mSUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
                    mEXDED = (.Item("EXEN").Total * mSUBSIDIO)
                    mEXNDE = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPGR1 As Double = 0
        Dim mPGR2 As Double = 0
        Dim mPGR3 As Double = 0

        Try
            ' Gravado amounts are grouped by Reglamento into three buckets: 80 to PGR1, 86 to PGR2
            ' and 79 to PGR3. Other values are skipped. The buckets are rebuilt from zero, unlike
            ' fnREGLAMENTO_IMPUESTOS, which adds to their current totals.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.Gravado <> 0 Then
                    Select Case mCONCEPTO.Reglamento
                        Case 80
                            mPGR1 += mCONCEPTO.Gravado
                        Case 86
                            mPGR2 += mCONCEPTO.Gravado
                        Case 79
                            mPGR3 += mCONCEPTO.Gravado
                    End Select
                End If
            Next
            mCONCEPTOS.Item("PGR1").Total = mPGR1
            mCONCEPTOS.Item("PGR2").Total = mPGR2
            mCONCEPTOS.Item("PGR3").Total = mPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim myValidacion As String

        Try
            ' 2%SN restarts at zero on each run, so only the concepts qualifying now contribute.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The leading and trailing commas keep a key from matching part of a longer key in
                ' Conceptos2pSn. The list is wrapped in commas and its spaces dropped, so its first
                ' and last keys match too.
                myValidacion = "," & mCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", myValidacion) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' Each qualifying perception adds its Total times _2PorcientoSobreNomina. To
                    ' qualify it must be type "P", nonzero, flagged Totaliza and listed in
                    ' Conceptos2pSn. For instance, a Total of 1000 with a factor of 0.02 adds 20.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Day counts are copied from the worker into DINCAP, DIAS and DAUS. The pay-out
            ' concept for the pay type is zeroed: CHEQ for card or cheque, and TOTA for any other
            ' value, including cash.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSiCal As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mPorciento100 As Double = .Item("50").Total
                        ' The block runs only when 01A has at least one capture. Cap1 is converted
                        ' with gPARAMS02.TipoCambio, Cap3 is used as is, and mSiCal is half the
                        ' resulting Total. With only Cap2 set, neither branch runs, 01A keeps its
                        ' Total and mSiCal stays 0. Example: Cap1 100 and TipoCambio 20 give 01A =
                        ' 2000 and mSiCal = 1000.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mSiCal = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mSiCal = .Item("01A").Total / 2
                            End If
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' An uncaptured 61 becomes mSiCal minus 65A, so 65A must already
                                ' hold its total. The value is stored as Cap1, marked captured and
                                ' passed to InsertIncidencia. When the result is nonzero, a later
                                ' call on the same concepts takes the Cap1 branch instead of
                                ' recomputing. Continuing the example, 65A = 150 gives 61 = 850.
                                .Item("61").Total = mSiCal - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            If .Item("50").Cap1 <> 0 Then
                                ' The stored Cap1 already has CHEQ taken off, so it is used as is
                                ' and saved back as a captured incidence.
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' An uncaptured 50 is 61 minus CHEQ, so CHEQ must already hold its
                                ' value. In the example, CHEQ = 600 gives 50 = 250. Like 61, it is
                                ' stored as Cap1, marked captured and saved as an incidence.
                                .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    ' no hace nada
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            ' Only perceptions whose Total is still zero are handled, so totals already set by
            ' earlier formulas are kept. Captured ones take their first nonzero capture, and
            ' uncaptured ones stay at zero. Exento and Gravado are reset only for these zero-Total
            ' perceptions.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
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
                    ' Gravado is the whole Total only when ClaseCon is exactly "NORMAL", with no
                    ' trimming or case folding. Any other class gets no taxable part.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part, Total minus Exento, to the bucket chosen by Reglamento.
            ' Example: Reglamento 86, Total 1500 and Exento 500 add 1000 to PGR2. Because it adds
            ' rather than assigns, the buckets accumulate across calls, and calling it twice for
            ' one concept counts that concept twice.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            ' Unlike perceptions, deductions are handled whatever their current Total, and every
            ' one ends with Exento and Gravado at zero. A captured deduction takes its first
            ' nonzero capture, or zero if none is set.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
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
                        ' An uncaptured deduction goes to fnCALCULaSALDoCONCEPTo, with the
                        ' balances and Operacion, only when AplicaSaldos is set and the concept
                        ' handles a balance. Otherwise its Total is kept as it was.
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
End Class
