' Payroll formulas that each take a worker, a period and the collection of payroll concepts, read
' the Total, Cap1 to Cap3 and other fields of concepts looked up by string key, and write results
' back into the Total of other keyed concepts. The functions declare no return type and set no
' return value, so they return Nothing, and their only output is what they store in the
' collection. Order of calls matters: PERC and DEDU must be summed before any net-pay routine,
' EXEN before its deductible split, and CHEQ before the foreign-currency routine. Every routine
' catches its own exceptions and shows the message, so a missing key stops that routine and keeps
' whatever it had already written. The helper subs fill concept totals from captured values, and
' the last function finds the most recent hiring anniversary.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are zeroed first because the loop only adds to them, so a second run
            ' without this reset would double them.
            mCONCEPTOS("PERC").Total = 0 : mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' PERC takes every perception flagged Totaliza, while NOGR below takes perceptions
                ' of class AJUSTE whether or not they are flagged. Example: perceptions of 3000
                ' and 2000 with Totaliza and an AJUSTE of 500 without it give PERC 5000 and NOGR
                ' 500.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & exc.Message)
        End Try
    End Function


    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset before summing, as with PERC, so the total only ever holds this run's
            ' deductions.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & exc.Message)
        End Try
    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is perceptions less deductions, so c_PERC_PERCEPCIONES_ and
                ' c_DEDU_DEDUCCIONES_ must have run first. Example: PERC 5000 and DEDU 1200 give
                ' 3800.
                Dim NetoaDepositar As Double = .item("PERC").Total - .item("DEDU").Total
                ' All three targets are zeroed so only the one matching the pay type keeps the
                ' net; a pay type that matches none of the three leaves all of them at 0.
                .Item("CHEQ").Total = 0 : .Item("TOTA").Total = 0 : .Item("TARJ").Total = 0
                ' The pay type is trimmed and upper-cased, so " tarjeta " and "TARJETA" both route
                ' the net to TARJ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .item("TARJ").Total = NetoaDepositar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .item("CHEQ").Total = NetoaDepositar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .item("TOTA").Total = NetoaDepositar
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & exc.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NetoaDepositar As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft record is only made when there are deductions; with DEDU at 0 the
                ' SGIRO total is left as it was.
                If .Item("DEDU").Total <> 0 Then
                    Dim mIDX As Integer
                    ' The worker's key, the period's current sequence, the signed net and the
                    ' period key are handed to the shared CreaSobreGiro routine before the
                    ' overdraft total is set here.
                    mIDX = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NetoaDepositar, mPERIODO.Clave.Trim)
                    If NetoaDepositar < 0 Then
                        ' A negative net becomes a positive overdraft amount. Example: PERC 1000
                        ' and DEDU 1300 give a net of -300 and SGIRO 300.
                        Dim msobregiro As Double = NetoaDepositar * -1
                        .Item("SGIRO").Total = msobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' The net is routed as in c_CHEQ_NOMINA_ELECTRONICA_ even when it is negative, so
                ' TARJ, CHEQ or TOTA can hold a negative amount.
                .Item("CHEQ").Total = 0 : .Item("TOTA").Total = 0 : .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .item("TARJ").Total = NetoaDepositar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .item("CHEQ").Total = NetoaDepositar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .item("TOTA").Total = NetoaDepositar
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & exc.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payments get CHEQ1; for any other pay type CHEQ1 is neither
            ' changed nor reset.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is perceptions less the totals of concepts 51, 59, 65 and REDO, not
                    ' less DEDU. Example: PERC 6000 with 500, 200, 300 and 0 gives 5000.
                    .Item("CHEQ1").Total = .item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + _
                    .Item("REDO").Total)
                End With
            End If
        Catch exc As Exception
            MessageBox.Show("c_CHEQ1_ : " & exc.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payments set TOTA here; for other pay types TOTA keeps its earlier value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch exc As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & exc.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXEN As Double = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with a nonzero total) Or
                ' (key 49); concept 49 adds its exempt part whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXEN = mEXEN + mCONCEPTO.Exento
                End If
            Next
            ' The sum is assigned, not added, so EXEN holds only this run's exempt amounts.
            mCONCEPTOS.Item("EXEN").Total = mEXEN
        Catch exc As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & exc.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The factor is a number used as a condition, so a factor of 0 skips the split and
                ' leaves EXDED and EXNDE unchanged.
                If gPARAMS02.FactorSubcidio Then
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mDED, mNDE As Double
                    ' The factor is a percentage. Example: a factor of 30 and EXEN 1000 give EXDED
                    ' 300 and EXNDE 700, which always add back to EXEN.
                    mDED = .Item("EXEN").Total * mFACTOR
                    mNDE = .Item("EXEN").Total - mDED
                    .Item("EXDED").Total = mDED
                    .Item("EXNDE").Total = mNDE
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & exc.Message)
        End Try
    End Function
    '' PERCEPCION GRAVADA POR PARAMETRO (CONCEPTO POR CONCEPTO)

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Gravado amounts are grouped by Reglamento: 80 into PGR1, 86 into PGR2 and 79 into
            ' PGR3; concepts with any other value are not counted, and the three totals are
            ' assigned rather than added to.
            Dim CPROMOSA, CNOMINA38, CNOMINA39 As Double
            CPROMOSA = 0 : CNOMINA38 = 0 : CNOMINA39 = 0
            Dim mReg As Integer

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        CPROMOSA = CPROMOSA + mCONCEPTO.Gravado
                    Case 86
                        CNOMINA38 = CNOMINA38 + mCONCEPTO.Gravado
                    Case 79
                        CNOMINA39 = CNOMINA39 + mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = CPROMOSA
            mCONCEPTOS.Item("PGR2").Total = CNOMINA38
            mCONCEPTOS.Item("PGR3").Total = CNOMINA39
        Catch exc As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & exc.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three results are zeroed first because the loop below only adds to them.
            mCONCEPTOS("2%SN").Total = 0 : mCONCEPTOS("B2%N").Total = 0 : mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key and the list are wrapped in commas, so only a whole key in the
                ' comma-separated list is matched.
                Dim mgcon As String = mCONCEPTO.Clave.Trim + ","
                ' InStr returns a position, which counts as true when nonzero. Spaces are stripped
                ' from the parameter list so "01, 02" matches like "01,02"; the concept must also
                ' be a perception with a nonzero total and the Totaliza flag.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mgcon) And mCONCEPTO.TipoConcepto.Trim = "P" And _
                mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS("2%SN")
                        ' 2%SN gets the concept total times the payroll-tax rate and B2%N gets the
                        ' untaxed base. Example: with a rate of 0.02, a listed concept of 1000
                        ' adds 20 to 2%SN and 1000 to B2%N.
                        .Total = .Total + mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    End With

                    With mCONCEPTOS("B2%N")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If
                ' This test matches the whole key, and it adds to BIETU whatever the concept's
                ' type, total or Totaliza flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    With mCONCEPTOS("BIETU")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If

            Next
        Catch exc As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & exc.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The worker's incapacity and absence days are copied into their concepts as totals,
            ' not amounts of money.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque payments clear CHEQ; every other pay type clears TOTA instead, and
            ' TARJ is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch exc As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & exc.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MDIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim MdiasPerido As Double
            With mCONCEPTOS
                Dim NetoaCobrar As Double = .Item("50").Total
                ' Cap1 is converted at the exchange rate, and Cap2 or Cap3 is taken as it is.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                    End If
                    ' Half of the 01A total. Example: Cap1 500 at an exchange rate of 20 gives a
                    ' total of 10000 and a half of 5000.
                    MdiasPerido = .Item("01A").Total / 2
                    ' A captured value for 61 wins in the order Cap1, Cap2, Cap3; only when all
                    ' three are zero is 61 derived from half of 01A.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' Example: 01A of 10000 gives a half of 5000, and a 65A of 1200 leaves
                        ' 3800 for concept 61.
                        .Item("61").Total = MdiasPerido - .Item("65A").Total
                        ' The derived amount is stored as Cap1 and marked as captured, so later
                        ' passes that read captured values see it, and it is recorded as an
                        ' incidence for the worker.
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 is kept as captured and the total is the amount net of CHEQ before
                        ' it is recorded as an incidence.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        ' Cap2 and Cap3 are taken as they are, without subtracting CHEQ and
                        ' without recording an incidence.
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' This needs CHEQ already worked out. Example: 3800 less a CHEQ of 1000
                        ' gives 2800, and 3800 is stored as Cap1.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & exc.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("c_IETU() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of one concept, its Total less its Exento, to PGR1, PGR2 or PGR3 by
    ''' Reglamento (80, 86 or 79). Unlike c_PGR1_PERCEPCION_GRAVADA_ it never resets them, so the
    ''' PGR totals hold the sum of every call since they were last zeroed. Example: a concept under
    ''' 86 with Total 800 and Exento 300 adds 500 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mReg As Integer
            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS("PGR1") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case 86
                    With mCONCEPTOS("PGR2") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case 79
                    With mCONCEPTOS("PGR3") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
            End Select

        Catch exc As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & exc.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            ' Only perceptions (type compared case-insensitively) whose total is still 0 are
            ' touched; a perception that already has a total keeps its total, Exento and Gravado.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And (mCONCEPTO.Total = 0) Then
                    ' For a captured concept the first nonzero of Cap1, Cap2 and Cap3 becomes the
                    ' total, in that order; a concept not captured keeps its total of 0.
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
                    ' Gravado equals Total only when ClaseCon is exactly NORMAL; any other class,
                    ' AJUSTE included, leaves it at 0 while Exento is set to 0 in every case.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("fnAplicaPercepciones : " & exc.Message)
        End Try
    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            ' Every deduction is handled, whatever its current total, and ends with Exento and
            ' Gravado at 0.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured values win in the order Cap1, Cap2, Cap3, and all three at zero
                    ' gives a total of 0.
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
                        ' A deduction that is not captured gets its total from its balance only
                        ' when balances are applied and the concept keeps a balance; otherwise its
                        ' total is left unchanged.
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

        Catch exc As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & exc.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of the hiring date if it has already come, and last year's
    ''' otherwise.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim result As Date
        Dim cMes As Integer = FechaIngreso.Month
        Dim cDia As Integer = FechaIngreso.Day
        Dim mANIV As Integer

        ' A 29 February hiring date has no anniversary in a non-leap year, so the flag makes that
        ' year use 28 February.
        If cMes = 2 And cDia = 29 And Not Date.IsLeapYear(Date.Now.Year) Then
            mANIV = 1
        Else
            mANIV = 0
        End If
        Dim lfecha As String
        ' The Integer flag is used as a condition, so 1 means true and 0 means false.
        If mANIV Then
            ' The minus binds tighter than the ampersand, so cDia - 1 is worked out before
            ' joining; 29 becomes 28. The string is day/month/year, so the parse below relies on
            ' the current culture reading dates in that order.
            lfecha = cDia - 1 & "/" & cMes & "/" & Date.Now.Year.ToString
        Else
            lfecha = cDia & "/" & cMes & "/" & Date.Now.Year.ToString
        End If
        result = Convert.ToDateTime(lfecha)

        ' DateDiff counts whole days from the anniversary to now, which is negative while this
        ' year's anniversary is still ahead.
        Dim mDIAS As Integer = DateDiff(DateInterval.Day, result, Date.Now)
        ' Date.Now carries a time and result is midnight, so on the anniversary itself the day
        ' difference is 0 and this year's date is returned. Example: hired 15/3, today
        ' 10/2, so this year's 15/3 is ahead and last year's 15/3 is returned.
        If mDIAS >= 0 Then
            Return result
        Else
            ' The leap-year test is repeated for the previous year because that year's anniversary
            ' is the one built next.
            If cMes = 2 And cDia = 29 And Not Date.IsLeapYear(Date.Now.Year - 1) Then
                mANIV = 1
            Else
                mANIV = 0
            End If

            If mANIV Then
                ' Here the year is also computed before joining, so the string carries the
                ' previous year's number rather than the current year followed by "-1".
                lfecha = cDia - 1 & "/" & cMes & "/" & Date.Now.Year - 1
            Else
                lfecha = cDia & "/" & cMes & "/" & Date.Now.Year - 1
            End If
            Return Convert.ToDateTime(lfecha)

        End If
    End Function
End Class
