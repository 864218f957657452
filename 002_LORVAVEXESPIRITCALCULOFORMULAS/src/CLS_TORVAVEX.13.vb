' Computes payroll concept totals for one worker and period. Each formula reads and writes entries
' of the concept collection by key, so one formula's output, such as concept 61, can be another's
' input within the same method. Payroll-tax bases are summed from parameter lists of keys, and day
' counts are copied from the worker. Captured foreign-currency pay is converted and split into
' derived concepts that are recorded as captured incidences. The business rules settle perceptions
' and deductions from their captured values, sort taxable amounts into three buckets by regulation
' code, and find a hire date's latest anniversary.
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO
#Region "FORMULAS()"
    ''' <summary>
    ''' Rebuilds three totals from zero on each call: 2%SN, its base B2%N, and the base BIETU. With
    ''' a listed perception totalling 1000 and a rate parameter of 0.02, 2%SN grows by 20 and B2%N
    ''' by 1000. The three targets are themselves members of the collection being walked, so they
    ''' are looked up by key.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mConcep As CLS_CONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in the list, also wrapped in commas
                ' with its spaces removed, so only a whole key matches: "1" does not match "10",
                ' and the last entry needs no comma of its own.
                Dim mClave As String = mConcep.Clave.Trim + ","
                ' The four tests are joined with And, so all of them are evaluated. InStr's
                ' position combined with the Boolean results is nonzero only when the key is found
                ' and the other three tests hold. The type here must be exactly "P" after
                ' trimming, with no case folding.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClave) _
                    And mConcep.TipoConcepto.Trim = "P" _
                    And mConcep.Total <> 0 _
                    And mConcep.Totaliza Then
                    With mCONCEPTOS("2%SN")
                        .Total = .Total + mConcep.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                    With mCONCEPTOS("B2%N")
                        .Total = .Total + mConcep.Total
                    End With
                End If
                ' This check ignores the concept type and Totaliza, so any listed concept adds to
                ' BIETU. The key is matched whole, in the same way as above.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcep.Clave.Trim & ",") <> 0 Then 'IETU = 1
                    With mCONCEPTOS("BIETU")
                        .Total = .Total + mConcep.Total
                    End With

                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop midway, so the three totals keep whatever was added
            ' before it.
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' It then clears one payment concept by payment type: CHEQ for card or cheque payments, and
    ''' TOTA for any other type, an empty one included.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The payment type is trimmed and upper-cased before comparison, so the case in which
            ' it was stored does not matter.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
                Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 01A has a nonzero capture. Its result feeds concept 61, which in turn
    ''' feeds concept 50, so the three blocks must stay in this order. The totals of 65A and CHEQ
    ''' are read as they stand when this is called.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Cheque As Double = mCONCEPTOS("50").Total
                        Dim mDivisasExtranjeras As Double
                        If mCONCEPTOS("01A").Cap1 <> 0 _
                            Or mCONCEPTOS("01A").Cap2 <> 0 _
                            Or mCONCEPTOS("01A").Cap3 <> 0 Then
                            ' Cap1 is multiplied by the TipoCambio parameter, while Cap3 is taken
                            ' as it is, and half of the 01A total is kept for concept 61. When
                            ' only Cap2 is set, 01A keeps its total and the half stays 0. Example:
                            ' Cap1 of 100 at a rate of 20 gives 01A 2000 and a half of 1000.
                            If mCONCEPTOS("01A").Cap1 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                                mDivisasExtranjeras = mCONCEPTOS("01A").Total / 2
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                                mDivisasExtranjeras = mCONCEPTOS("01A").Total / 2
                            End If
                            ' The first nonzero capture of 61 wins. Only when none exists is 61
                            ' derived as the half less the total of 65A, so 1000 - 200 gives 800
                            ' in the example.
                            If mCONCEPTOS("61").Cap1 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                            Else
                                mCONCEPTOS("61").Total = mDivisasExtranjeras - mCONCEPTOS("65A").Total
                                ' The derived amount is written back as Cap1, flagged captured and
                                ' recorded through InsertIncidencia under the worker's key. A
                                ' later pass therefore takes the Cap1 branch instead of deriving
                                ' it again, while a derived 0 leaves Cap1 at 0 and is derived
                                ' anew.
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' Concept 50 follows the same order, but a captured Cap1 is also
                            ' flagged and recorded as an incidence. With nothing captured it
                            ' becomes 61 less CHEQ, so 800 - 300 gives 500.
                            If mCONCEPTOS("50").Cap1 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                            Else
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) <> 0 Then 'IETU = 1
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "REGLAS DE NEGOCIO"
    ''' <summary>
    ''' Settles each perception (type P, in any case) whose total is still 0, so totals already set
    ''' by the formulas are left alone. A captured concept takes its first nonzero capture in the
    ''' order Cap1, Cap2, Cap3, or 0 if none is set.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                 , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 , ByVal Operacion As String) 'D=CALCULO,A=AJUSTE,C=COMPENSACION
        Try
            For Each mCONC As CLS_CONCEPTO In mCONCEPTOS
                If mCONC.TipoConcepto.Trim.ToUpper = "P" And mCONC.Total = 0 Then
                    If mCONC.Capturado Then
                        If mCONC.Cap1 <> 0 Then
                            mCONC.Total = mCONC.Cap1
                        ElseIf mCONC.Cap2 <> 0 Then
                            mCONC.Total = mCONC.Cap2
                        ElseIf mCONC.Cap3 <> 0 Then
                            mCONC.Total = mCONC.Cap3
                        Else
                            mCONC.Total = 0
                        End If
                    End If
                    mCONC.Exento = 0
                    ' Each such perception ends with nothing exempt. ClaseCon is compared without
                    ' trimming or case folding, so only an exact "NORMAL" makes the total taxable.
                    mCONC.Gravado = IIf(mCONC.ClaseCon = "NORMAL", mCONC.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part of one concept, Total less Exento, to a bucket chosen by its
    ''' Reglamento character code: P goes to PGR1, V to PGR2 and O to PGR3. Any other code adds
    ''' nothing. A concept of 500 with 150 exempt adds 350. The buckets are never cleared here, so
    ''' each call for the same concept adds again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case AscW("P"c)
                    With mCONCEPTOS("PGR1")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case AscW("V"c)
                    With mCONCEPTOS("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case AscW("O"c)
                    With mCONCEPTOS("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Settles each deduction (type D, in any case). Unlike perceptions, a captured deduction is
    ''' overwritten whatever its current total, taking the first nonzero of Cap1, Cap2 and Cap3, or
    ''' 0. An uncaptured deduction goes to fnCALCULaSALDoCONCEPTo with the operation code only when
    ''' balances are to be applied and the concept manages a balance; otherwise its total stays as
    ''' it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal AplicaSaldos As Boolean _
                                        , ByVal Operacion As String) 'D=CALCULO,A=AJUSTE,C=COMPENSACION
        Try
            For Each mCONC As CLS_CONCEPTO In mCONCEPTOS
                If mCONC.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONC.Capturado Then
                        If mCONC.Cap1 <> 0 Then
                            mCONC.Total = mCONC.Cap1
                        ElseIf mCONC.Cap2 <> 0 Then
                            mCONC.Total = mCONC.Cap2
                        ElseIf mCONC.Cap3 <> 0 Then
                            mCONC.Total = mCONC.Cap3
                        Else
                            mCONC.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONC.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mCONC, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exento and Gravado are zeroed for every deduction, captured or not.
                    mCONC.Exento = 0
                    mCONC.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns this year's anniversary of the hire date if it lies before today, and otherwise the
    ''' one a year earlier, reading the clock on each call. A 29 February hire is moved to 28
    ''' February in whichever of the two years is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Isleap As Integer = 0
        Dim mes = FechaIngreso.Month
        Dim dia = FechaIngreso.Day
        If mes = 2 And dia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then Isleap = 1
        End If
        If Isleap Then
            ' A 29 February hire falls on 28 February in a non-leap year. The date is built from
            ' its year, month and day parts.
            fnUltimoAniversario = New Date(Date.Now.Year, mes, dia - 1)
        Else
            fnUltimoAniversario = New Date(Date.Now.Year, mes, dia)
        End If
        ' Date.Now carries the time of day, while the built date is at midnight. An anniversary
        ' falling today gives a difference under one day, which counts as 0 and selects the
        ' previous year. An anniversary later this year gives a negative count and also selects
        ' the previous year.
        Dim dias As Integer = DateDiff(DateInterval.Day, fnUltimoAniversario, Date.Now)
        If dias > 0 Then
            Return fnUltimoAniversario
        Else
            Isleap = 0
            ' The leap test is repeated for the earlier year, because the flag set for the current
            ' year does not apply to it.
            If mes = 2 And dia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then Isleap = 1
            End If
            If Isleap Then
                ' The previous year is passed as the year part of the date.
                fnUltimoAniversario = New Date(Date.Now.Year - 1, mes, dia - 1)
            Else
                fnUltimoAniversario = New Date(Date.Now.Year - 1, mes, dia)
            End If
            Return fnUltimoAniversario
        End If
    End Function
#End Region
End Class
