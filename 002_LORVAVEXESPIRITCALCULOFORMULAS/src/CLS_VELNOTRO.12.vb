' Computes payroll concepts for one worker in a period by reading and writing the Total, Cap1 to
' Cap3, Exento and Gravado fields of entries in a shared concept collection, looked up by key
' strings. The c_ functions fill specific keyed totals: payroll-tax and IETU bases from parameter
' lists, incapacity and absence days, and a foreign-currency payment that feeds concepts 61 and
' 50. The protected helpers sweep the whole collection by concept type (P, C, D), settle totals
' from the first nonzero capture field and reset exempt and taxed parts. fnREGLAMENTO_IMPUESTOS
' adds one concept's taxed part into PGR1 to PGR3. Every method catches its own exceptions and
' shows the message in a message box instead of raising it, so a failure leaves the collection
' partly updated.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODELO.HELPER

#End Region

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Rebuilds the 2% payroll tax (2%SN), its base (B2%N) and the IETU base (BIETU). All three are
    ''' zeroed first, so calling it again recomputes them instead of adding to old values. For
    ''' example, a listed perception of 10,000 with a rate of 0.02 adds 200 to 2%SN and 10,000 to
    ''' B2%N.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As String


            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                ' The key is matched whole between commas, so key "1" does not match "10" or
                ' "01", and the last entry of the list counts too.
                Concepto = "," & mCONCEPTO.Clave.Trim & ","
                ' Spaces are stripped from the parameter list first, so "1, 2" matches like "1,2".
                ' A concept counts only if it is type P, totals, and has a nonzero Total. That
                ' Total is read as it stands, so only amounts already computed by earlier steps
                ' are included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Concepto) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza) Then
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' The IETU list uses the same whole-key match but none of the type, nonzero or
                ' Totaliza tests, so any listed concept adds its Total, whatever its type.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes one of
    ''' two totals by payment type: CHEQ when the trimmed, upper-cased type is TARJETA or CHEQUE,
    ''' otherwise TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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

    ''' <summary>
    ''' Does nothing unless at least one capture field of 01A is nonzero. The 01A total comes from
    ''' the first nonzero of Cap1, Cap2 or Cap3, and half of it is the base for concept 61. For
    ''' example, Cap1 of 1,000 at a rate of 20 gives 01A of 20,000 and a base of 10,000; with 65A at
    ''' 1,500, concept 61 becomes 8,500.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim xdiasmes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Dollar_Hoy As Double = mCONCEPTOS.Item("50").Total

                        ' Cap1 is converted at the exchange rate; Cap2 and Cap3 are taken as is.
                        If mCONCEPTOS.Item("01A").Cap1 <> 0 Or mCONCEPTOS.Item("01A").Cap2 <> 0 Or mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                            Dim CapturaBase As Double
                            If mCONCEPTOS.Item("01A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                                CapturaBase = mCONCEPTOS.Item("01A").Total / 2
                            Else
                                If mCONCEPTOS.Item("01A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap2
                                    CapturaBase = mCONCEPTOS.Item("01A").Total / 2
                                ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                                    CapturaBase = mCONCEPTOS.Item("01A").Total / 2
                                End If
                            End If
                            ' Concept 61 keeps its own first nonzero capture when one exists. Only
                            ' when all three are zero is it derived from the 01A base.
                            If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                            Else
                                If mCONCEPTOS.Item("61").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                                Else
                                    If mCONCEPTOS.Item("61").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                                    Else
                                        ' 65A is read as it stands when this runs. The result is
                                        ' written into Cap1 and marked captured, so on a later
                                        ' call the Cap1 branch above keeps this figure even if 01A
                                        ' or 65A change. The exception is a result of zero, which
                                        ' leaves Cap1 at 0 and is derived again.
                                        mCONCEPTOS.Item("61").Total = CapturaBase - mCONCEPTOS.Item("65A").Total
                                        mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                        mCONCEPTOS.Item("61").Capturado = True
                                        mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                    End If
                                End If
                            End If
                            If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and the total is taken
                                ' net of CHEQ on every run.
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            Else
                                ' Cap2 and Cap3 of concept 50 are taken as they are, without
                                ' subtracting CHEQ; only the Cap1 path and the derived path are
                                ' net of CHEQ.
                                If mCONCEPTOS.Item("50").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                                Else
                                    If mCONCEPTOS.Item("50").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                                    Else
                                        ' For example, 61 of 7,000 with CHEQ of 2,000 gives
                                        ' 2,000 less, a payout of 5,000; Cap1 keeps the 7,000.
                                        mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total
                                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                        mCONCEPTOS.Item("50").Capturado = True
                                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                    End If
                                End If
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
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perceptions (type P, trimmed and case-insensitive) whose Total is still zero. A
    ''' captured one takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero; an
    ''' uncaptured one stays at 0. A perception that already has a total is skipped whole, so its
    ''' exempt and taxed split is not touched. The worker, period, annual, balance, overtime and
    ''' operation parameters are not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            For Each mCONCEPTO In mCONCEPTOS


                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If

                    mCONCEPTO.Exento = 0
                    ' The class test is exact and case-sensitive, so only ClaseCon "NORMAL" makes
                    ' the whole Total taxed; any other value, such as "normal", gives a taxed part
                    ' of 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same capture fallback to type C concepts, but only to those that are captured
    ''' and still have a zero Total. Both the exempt and taxed parts of every matched concept are
    ''' set to 0.
    ''' </summary>
    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "C" And mCONCEPTO.Total = 0 And mCONCEPTO.Capturado Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the concept's taxed part (Total minus Exento) to an accumulator chosen by its
    ''' Reglamento code: 80 to PGR1, 86 to PGR2, 79 to PGR3. Any other code adds nothing. For
    ''' example, a Total of 5,000 with 1,200 exempt under code 86 adds 3,800 to PGR2. Because it
    ''' accumulates, calling it twice for one concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other sweeps, every deduction (type D) is handled whatever its current Total. A
    ''' captured one is overwritten with its first nonzero capture field, or 0. An uncaptured one
    ''' goes to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is True and the concept keeps a
    ''' balance; otherwise its Total is left as it is. Exempt and taxed parts are zeroed for all
    ''' deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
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
    ''' Returns this year's anniversary of FechaIngreso once it has passed, otherwise last year's.
    ''' For example, a hire day in June, run in March, gives last year's June anniversary.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        Dim AcumulaDias As Integer = 0
        ' A 29 February hire date is moved to the 28th when the current year is not a leap year,
        ' because building 29 February would throw.
        If (Mes = 2) And (Dia = 29) And (Date.IsLeapYear(Date.Now.Year) = False) Then
            AcumulaDias = 1
        End If

        ' The date is built from its parts, so the current culture plays no part.
        Dim xDate As Date = New Date(Date.Now.Year, Mes, Dia - AcumulaDias)
        Dim Dias As Integer = DateDiff(DateInterval.Day, xDate, Date.Now)
        If (Dias > 0) Then
            Return xDate
        Else
            ' The previous year's leap status is checked separately, since it can differ from the
            ' current year's.
            If (Mes = 2) And (Dia = 29) And (Date.IsLeapYear(Date.Now.Year - 1) = False) Then
                AcumulaDias = 1
            Else
                AcumulaDias = 0
            End If

            Return New Date(Date.Now.Year - 1, Mes, Dia - AcumulaDias)
        End If
    End Function

End Class
