' Computes payroll concept totals for one worker in one period. All results are written into the
' shared mCONCEPTOS collection, keyed by concept code, and many inputs come from the global
' gPARAMS02. The routines sum taxable amounts into PGR1 to PGR3 by regulation code, build the 2%
' payroll and IETU bases from comma-separated code lists, copy day counts, and derive concepts 61
' and 50 from the 01A foreign-currency salary. They also apply captured amounts to perceptions and
' deductions and find the worker's last hiring anniversary. Every routine catches its own
' exceptions and only shows a message box, so a failure leaves any totals assigned so far in place
' and the caller's run continues.
Imports System.Windows.Forms
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds PGR1, PGR2 and PGR3 from scratch by summing the Gravado of every concept with
    ''' Reglamento 80, 86 or 79; any other code is ignored. It overwrites the three totals, whereas
    ''' fnREGLAMENTO_IMPUESTOS adds Total minus Exento one concept at a time, so whichever of the
    ''' two runs last decides the values.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Contador As Double = 0
            Dim TotalPercepcion7 As Double = 0
            Dim PercepcionGravada As Double = 0
            Dim csConcepto As CLS_CONCEPTO
            For Each csConcepto In mCONCEPTOS
                Select Case csConcepto.Reglamento
                    Case 80
                        Contador = Contador + csConcepto.Gravado
                    Case 86
                        TotalPercepcion7 = TotalPercepcion7 + csConcepto.Gravado
                    Case 79
                        PercepcionGravada = PercepcionGravada + csConcepto.Gravado
                End Select
            Next
            ' If any of these key lookups throws, the catch below shows a message, and totals
            ' assigned before it keep their new values.
            mCONCEPTOS("PGR1").Total = Contador
            mCONCEPTOS("PGR2").Total = TotalPercepcion7
            mCONCEPTOS("PGR3").Total = PercepcionGravada
        Catch e As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the 2% payroll tax (2%SN), its base (B2%N) and the IETU base (BIETU) in a single pass
    ''' over every concept.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SN As String
            ' Zeroing first makes the method repeatable, so a second run gives the same totals
            ' instead of doubling them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim csConcepto As CLS_CONCEPTO
            For Each csConcepto In mCONCEPTOS
                SN = csConcepto.Clave.Trim & ","

                ' The list is wrapped in commas and searched for ",key,", so only whole list
                ' entries match, the last one included. Only nonzero perceptions with Totaliza
                ' set count.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & SN) And csConcepto.TipoConcepto.Trim = "P" And csConcepto.Total <> 0) And csConcepto.Totaliza Then
                    ' For example, a listed perception with Total 1000 and _2PorcientoSobreNomina
                    ' 0.02 adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += (csConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += (csConcepto.Total)
                End If


                ' ConceptosIETU is also matched on whole entries.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & csConcepto.Clave.Trim & ",") <> 0 Then
                    ' Unlike the 2% test, there is no type, Totaliza or nonzero filter here, so
                    ' any listed concept, including a deduction, adds its Total as stored.
                    mCONCEPTOS("BIETU").Total += csConcepto.Total
                End If


            Next
        Catch e As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & e.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and vacation days into DINCAP and DVAC. DAUS adds incapacity
    ''' days to absence days, so 2 absence days and 3 incapacity days give 5.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo + mCONCEPTOS("DINCAP").Total

            ' TipoPago is compared trimmed and case-insensitively. Card or cheque zeroes CHEQ, and
            ' any other value, including empty, zeroes TOTA, while the other concept keeps its
            ' current total.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch e As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless 01A has at least one nonzero capture. Among Cap1, Cap2 and Cap3, the
    ''' first nonzero one in that order decides 01A's total, and half of that total is the base for
    ''' 61.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcSaldoTotalNeto As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mSalarioSemanal As Double

                        lcSaldoTotalNeto = mCONCEPTOS("50").Total

                        If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                            If mCONCEPTOS("01A").Cap1 <> 0 Then  'SALDO NETO
                                ' Cap1 is in foreign currency. For example, Cap1 = 100 with
                                ' TipoCambio = 20 gives 2000, and mSalarioSemanal is half of
                                ' that, 1000. Cap2 or Cap3 is taken as the total as is.
                                mCONCEPTOS("01A").Total = (mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio)
                                mSalarioSemanal = (mCONCEPTOS("01A").Total / 2)
                            ElseIf mCONCEPTOS("01A").Cap2 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap2
                                mSalarioSemanal = (mCONCEPTOS("01A").Total / 2)
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                                mSalarioSemanal = (mCONCEPTOS("01A").Total / 2)
                            End If

                            ' 61 also takes its first nonzero capture. When it has none, it
                            ' becomes half of 01A minus 65A, and that value is stored into Cap1,
                            ' marked Capturado and recorded as an incidence for the worker, so the
                            ' next run finds Cap1 set and keeps it rather than recomputing. For
                            ' example, 01A = 2000 and 65A = 150 give 61 = 850.
                            If mCONCEPTOS("61").Cap1 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                            Else
                                mCONCEPTOS("61").Total = mSalarioSemanal - mCONCEPTOS("65A").Total
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' When Cap1 is already set, it keeps the amount before CHEQ, and
                            ' each run subtracts CHEQ from it into Total.
                            If mCONCEPTOS("50").Cap1 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then

                                ' A Cap2 or Cap3 value is taken as is: CHEQ is not subtracted and
                                ' Capturado is not set.
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                            Else
                                ' This reads 61.Total, so 61 has to be settled above before
                                ' 50. For example, 61 = 1000 and CHEQ = 200 give 50 = 800,
                                ' and 1000 is kept as the captured Cap1.
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch e As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & e.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csConcepto As CLS_CONCEPTO

            For Each csConcepto In mCONCEPTOS
                If (InStr(gPARAMS02.ConceptosIETU, csConcepto.Clave.Trim)) Then
                End If
            Next
        Catch e As Exception
            MessageBox.Show("c_IETU() : " & e.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles only perceptions (TipoConcepto P, trimmed and upper-cased) whose Total is still 0. A
    ''' perception already given a total by a formula such as c_01A_DIVISAS_EXTRANJERAS_ is skipped
    ''' entirely, so its Exento and Gravado are also left as they were.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal Operacion As String)

        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    ' A captured perception takes its first nonzero capture. An uncaptured one
                    ' keeps Total 0 but still has Exento and Gravado reset below.
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If

                    Concepto.Exento = 0
                    ' ClaseCon is compared exactly, without trimming or case folding. For example,
                    ' a captured concept with Cap1 0 and Cap2 500 gets Total 500 and, if NORMAL,
                    ' Gravado 500; any other class gets Gravado 0.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch e As Exception
            MessageBox.Show("fnAplicaPercepciones : " & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept to PGR1, PGR2 or PGR3 by its Reglamento. Total 1000
    ''' with Exento 300 adds 700. Because it accumulates, calling it twice for the same concept
    ''' counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch e As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles every deduction (TipoConcepto D). There is no Total = 0 filter here, unlike
    ''' perceptions, so a captured deduction's Total is overwritten with its first nonzero capture
    ''' on every run, or set to 0 when all three captures are zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal AplicaSaldos As Boolean, _
                                            ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then

                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction changes only when balances are to be applied and
                        ' the concept tracks a balance. The work is then passed to
                        ' fnCALCULaSALDoCONCEPTo with the balances and Operacion; otherwise Total
                        ' stays as it was.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, whatever branch ran above.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch e As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the month and day of FechaIngreso are used. The date is built as a day/month/year
    ''' string for the current year and parsed with Convert.ToDateTime. This year's anniversary is
    ''' returned only if it falls on an earlier calendar day than today; otherwise last year's is
    ''' returned.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaAniversario As System.DateTime
        Dim lcBisiestoAnterior As Integer
        Dim FechaString As String
        Dim nDiasUltAniver As Integer
        Dim lcMes As Integer = FechaIngreso.Month
        Dim lcDia As Integer = FechaIngreso.Day
        ' lcBisiesto is 1 only for a 29/2 hiring date when the current year is not leap; the
        ' anniversary is then taken as 28/2.
        Dim lcBisiesto As Integer = If((lcMes = 2 And lcDia = 29) AndAlso System.DateTime.IsLeapYear(System.DateTime.Now.Year) = False, 1, 0)

        If lcBisiesto Then
            FechaString = CStr((lcDia - 1) & "/" & lcMes & "/" & Date.Now.Year.ToString)
        Else
            FechaString = CStr(lcDia & "/" & lcMes & "/" & Date.Now.Year.ToString)
        End If

        FechaAniversario = Convert.ToDateTime(FechaString)
        ' DateDiff by day counts day boundaries, so an anniversary falling today gives 0 and falls
        ' through to last year's date.
        nDiasUltAniver = DateDiff(DateInterval.Day, FechaAniversario, Date.Now)

        If nDiasUltAniver > 0 Then
            Return FechaAniversario
        Else
            ' lcBisiestoAnterior is set only for 29/2 hires; for any other date it keeps its
            ' default of 0. For example, in a leap year when 29/2 has not passed, a non-leap
            ' previous year gives 28/2 of that year.
            If lcMes = 2 And lcDia = 29 Then
                If System.DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    lcBisiestoAnterior = 1
                Else
                    lcBisiestoAnterior = 0
                End If
            End If

            If lcBisiestoAnterior Then
                FechaString = (lcDia - 1) & "/" & lcMes & "/" & (System.DateTime.Now.Year - 1)
            Else
                FechaString = lcDia & "/" & lcMes & "/" & (Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(FechaString)
        End If
    End Function

End Class
