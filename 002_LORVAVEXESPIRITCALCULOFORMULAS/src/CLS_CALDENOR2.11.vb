' Payroll formula routines that read and write concept totals in a per-worker collection keyed by
' concept codes. Each c_ routine fills one or a few result concepts from others, so the order of
' calls matters: DEDU must be summed before the net-pay routines subtract it, EXEN before
' c_EXEN_DEDUCIBLE_ splits it, and CHEQ before c_01A_DIVISAS_EXTRANJERAS_ subtracts it. The
' protected subs prepare perceptions and deductions from captured amounts and add taxable amounts
' into PGR1 to PGR3. fnUltimoAniversario finds the last past anniversary of a date. Each c_ and fn
' routine other than fnUltimoAniversario catches its own exceptions and shows a message box, so a
' failure leaves totals partly updated and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.DB

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

    ''' <summary>
    ''' Adds into DEDU the Total of every concept whose type is "D" and whose Totaliza flag is set.
    ''' Concepts of other types, or with Totaliza off, are ignored. Example: deductions of 300 and
    ''' 200 that totalize, plus one of 50 that does not, give DEDU = 500.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCLS_CONCEPTO As CLS_CONCEPTO
            ' Resetting first keeps a repeated run from adding the same deductions again on top of
            ' the last result.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each xCLS_CONCEPTO In mCONCEPTOS
                If xCLS_CONCEPTO.TipoConcepto.Trim = "D" And xCLS_CONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += xCLS_CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU. It goes to exactly one of TARJ, CHEQ or TOTA by the worker's pay
    ''' type, which is trimmed and upper-cased before comparison. Example: PERC 10000, DEDU 2500 and
    ''' pay type " cheque " give CHEQ = 7500, with TARJ and TOTA at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCheque As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three are cleared before routing, so a pay type that matches none of the
                ' three words leaves every net-pay concept at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mCheque
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes net pay the same way as c_CHEQ_NOMINA_ELECTRONICA_ and also handles overdraft when
    ''' any deduction exists.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SecSobreGiro As Integer
            With mCONCEPTOS
                Dim mCheque As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' With DEDU at zero no overdraft record is created, and SGIRO keeps whatever value
                ' it had.
                If .Item("DEDU").Total <> 0 Then
                    ' The net amount is passed as computed, so it may be negative; the call
                    ' happens for positive and negative nets alike.
                    SecSobreGiro = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mCheque, mPERIODO.Clave.Trim)
                    ' SGIRO holds the size of a negative net: a net of −300 gives SGIRO 300, while
                    ' a net of zero or more sets it to 0. The routed net-pay concept below still
                    ' receives the signed value.
                    If mCheque < 0 Then
                        Dim mSGIRO As Double = mCheque * -1
                        .Item("SGIRO").Total = mSGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mCheque
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payments only, CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO;
    ''' DEDU is not used. Example: PERC 8000, with 51 = 500, 59 = 300, 65 = 200 and REDO = 0, gives
    ''' CHEQ1 = 7000. For other pay types CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA becomes PERC minus DEDU only for cash payments; for any other pay type TOTA is not
    ''' touched here.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCLS_CONCEPTO As CLS_CONCEPTO
            Dim TotalExento As Double
            TotalExento = 0
            For Each xCLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test reads as (type "P" and nonzero Total) or
                ' key "49". Concept 49 contributes its Exento whatever its type or Total.
                If xCLS_CONCEPTO.TipoConcepto.Trim = "P" And xCLS_CONCEPTO.Total <> 0 Or xCLS_CONCEPTO.Clave.Trim = "49" Then
                    TotalExento += xCLS_CONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten, not added to, because the sum is built locally from zero.
            mCONCEPTOS.Item("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part EXDED and the remainder EXNDE, using a percentage from
    ''' the global parameters.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a factor of zero neither EXDED nor EXNDE is written, so both keep their
                ' earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The factor is read as a percentage: 40 becomes 0.4, so EXEN 1000 gives EXDED
                    ' 400 and EXNDE 600. The two parts always add back up to EXEN.
                    Dim SUCURSAL_FACTOR_SUBCIDIO As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mEXDED As Double = .Item("EXEN").Total * SUCURSAL_FACTOR_SUBCIDIO
                    Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only calls GENERA_PERCEPCION_GRAVADA_ and reports any exception from it under this routine's
    ''' name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds three sums in one pass. B2%N sums qualifying perception Totals, and 2%SN sums the
    ''' same Totals times a configured factor. For example, a listed perception of 5000 with a
    ''' factor of 0.02 adds 5000 to B2%N and 100 to 2%SN. BIETU sums the concepts in the IETU list.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCLS_CONCEPTO As CLS_CONCEPTO
            Dim mStringConcepto As String
            ' All three are zeroed first so that reruns do not double them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each xCLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma pairs with the leading comma added in the test, forming
                ' ",key,".
                mStringConcepto = xCLS_CONCEPTO.Clave.Trim + ","
                ' InStr returns a position, which counts as true when nonzero. All four terms are
                ' evaluated, since And does not short-circuit. The list is wrapped in commas and
                ' the key searched as ",key,", so only a whole key matches, first and last included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mStringConcepto) And xCLS_CONCEPTO.TipoConcepto.Trim = "P" And xCLS_CONCEPTO.Total <> 0 And xCLS_CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += xCLS_CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += xCLS_CONCEPTO.Total
                End If
                ' Spaces are stripped here with String.Replace. Type, Total and Totaliza are not
                ' checked, so any listed concept, including a deduction or a zero, is added to
                ' BIETU.
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & xCLS_CONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += xCLS_CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Records the worker's incapacity and absence days as concept totals and clears one net-pay
    ''' concept. Card and cheque clear CHEQ; any other pay type, including an unrecognised one,
    ''' clears TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Builds a foreign-currency perception and derives concepts 61 and 50 from it. Nothing happens
    ''' unless 01A has at least one nonzero capture.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim TotalFaltas As Double = mCONCEPTOS.Item("50").Total
                        Dim TotalPerd2 As Double
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is converted at the global exchange rate, while Cap3 is used as
                            ' it is. If only Cap2 is set, neither branch runs: 01A's Total stays
                            ' as it was and the half used below stays 0.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                TotalPerd2 = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                TotalPerd2 = .Item("01A").Total / 2
                            End If
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' With no capture, 61 is half of 01A minus 65A. Example: 01A Cap1
                                ' 1000 at rate 20 gives 20000, half is 10000, and with 65A at
                                ' 1500, 61 = 8500. Storing it in Cap1 and marking it captured
                                ' makes a later run on the same concept take the Cap1 branch and
                                ' keep this figure.
                                .Item("61").Total = TotalPerd2 - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                                ' from it into Total.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' 50 takes 61 as its base. Continuing the example with CHEQ at
                                ' 3000 gives 50 Cap1 = 8500 and Total = 5500, so CHEQ has to be
                                ' computed before this runs.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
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
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCLS_CONCEPTO As CLS_CONCEPTO

            For Each xCLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, xCLS_CONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prepares perceptions whose Total is still zero. A captured one takes its first nonzero
    ''' capture, checked as Cap1, then Cap2, then Cap3. Perceptions that already carry a Total are
    ''' left alone entirely, including their exempt and taxable parts.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal Operacion As String)

        Dim xCLS_CONCEPTO As CLS_CONCEPTO
        Try
            For Each xCLS_CONCEPTO In mCONCEPTOS
                ' The type is upper-cased here, so "p" also matches; the c_ routines compare it as
                ' stored.
                If xCLS_CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And xCLS_CONCEPTO.Total = 0 Then
                    If xCLS_CONCEPTO.Capturado = True Then
                        If xCLS_CONCEPTO.Cap1 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap1
                        ElseIf xCLS_CONCEPTO.Cap2 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap2
                        ElseIf xCLS_CONCEPTO.Cap3 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap3
                        Else
                            xCLS_CONCEPTO.Total = 0
                        End If
                    End If
                    xCLS_CONCEPTO.Exento = 0
                    ' Exento is reset, and only class "NORMAL" makes the whole Total taxable; any
                    ' other class gets Gravado 0. A perception that is not captured also passes
                    ' through here with Total 0, so both parts end at 0.
                    xCLS_CONCEPTO.Gravado = IIf(xCLS_CONCEPTO.ClaseCon = "NORMAL", xCLS_CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for rule numbers
    ''' 80, 86 or 79; any other number adds nothing. Example: Total 1200, Exento 200 and rule 86 add
    ''' 1000 to PGR2. Because it adds to a running total, calling it twice for one concept counts
    ''' that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Else

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares every deduction. Captured ones take their first nonzero capture in the order Cap1,
    ''' Cap2, Cap3. Uncaptured ones with balance handling get their amount from
    ''' fnCALCULaSALDoCONCEPTo when AplicaSaldos is True. Any other uncaptured deduction keeps its
    ''' existing Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim xCLS_CONCEPTO As CLS_CONCEPTO
        Try
            For Each xCLS_CONCEPTO In mCONCEPTOS
                If xCLS_CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If xCLS_CONCEPTO.Capturado = True Then
                        If xCLS_CONCEPTO.Cap1 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap1
                        ElseIf xCLS_CONCEPTO.Cap2 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap2
                        ElseIf xCLS_CONCEPTO.Cap3 <> 0 Then
                            xCLS_CONCEPTO.Total = xCLS_CONCEPTO.Cap3
                        Else
                            xCLS_CONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos = True Then
                            If xCLS_CONCEPTO.IsManejaSaldo = True Then fnCALCULaSALDoCONCEPTo(xCLS_CONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Both parts are cleared for every deduction, whichever path set its Total
                    ' above.
                    xCLS_CONCEPTO.Exento = 0
                    xCLS_CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of the given date that lies strictly before today: this
    ''' year's if it has already passed, otherwise last year's. A 29 February date becomes 28
    ''' February when the target year is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Aniver As Date
        Dim sAniver As String
        With FechaIngreso
            Dim Mes As Integer = .Month
            Dim Dia As Integer = .Day
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year) = False Then
                    sAniver = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString
                Else
                    sAniver = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
                End If
            Else
                sAniver = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        End With
        ' The string is built as day/month/year and is parsed with that exact pattern, so the
        ' result does not depend on the current culture.
        Aniver = Date.ParseExact(sAniver, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts calendar-day boundaries, so on the anniversary day itself the
        ' result is 0 and last year's date is returned.
        Dim iDias As Integer = DateDiff(DateInterval.Day, Aniver, Date.Now)
        If iDias > 0 Then
            Return Aniver
        Else
            With FechaIngreso
                Dim Mes As Integer = .Month
                Dim Dia As Integer = .Day
                If Mes = 2 And Dia = 29 Then
                    ' The leap check uses last year because that is the year the fallback date is
                    ' built in.
                    If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                        ' Subtraction binds tighter than &, so Date.Now.Year - 1 becomes the
                        ' previous year as a number before it is joined into the string.
                        sAniver = Dia - 1 & "/" & Mes & "/" & Date.Now.Year - 1
                    Else
                        sAniver = Dia & "/" & Mes & "/" & Date.Now.Year - 1
                    End If
                Else
                    sAniver = Dia & "/" & Mes & "/" & Date.Now.Year - 1
                End If
            End With
            Aniver = Date.ParseExact(sAniver, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return Aniver
        End If

    End Function

End Class
