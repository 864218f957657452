' Payroll formula routines that each take a worker, a period and the concept collection, and write
' results into concepts looked up by key, so later formulas read totals stored by earlier ones.
' Deductions are summed into DEDU, and net pay (PERC minus DEDU) is routed to TARJ, CHEQ or TOTA
' by the worker's payment type. Exempt amounts are summed into EXEN and split by a subsidy
' percentage, and payroll-tax and IETU bases are accumulated. Order matters: net-pay routines need
' PERC and DEDU set, the split needs EXEN, and the foreign-currency routine reads CHEQ.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sums the Total of every concept of type "D" with Totaliza set into DEDU. Each routine here
    ''' catches its own exception and only shows a message box, so a failure leaves partial totals
    ''' and the caller carries on.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_CONCEPTO
        Try
            ' The loop only adds, so DEDU is cleared first or a second run would add onto the
            ' previous result.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each X In mCONCEPTOS
                If X.TipoConcepto.Trim = "D" And X.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += X.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay goes to exactly one bucket chosen by the trimmed, uppercased payment type. Example:
    ''' PERC 12000, DEDU 2500, TipoPago " cheque " gives CHEQ 9500 with TARJ and TOTA 0. Any other
    ''' payment type leaves all three at zero, and a negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClaveTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total
                Dim Sgiro As Double
                Dim lngfolio As Integer

                ' SGIRO is only touched when DEDU is nonzero; otherwise it keeps whatever value it
                ' had. CreaSobreGiro is called with the net amount whether it is positive or
                ' negative.
                If .Item("DEDU").Total <> 0 Then
                    lngfolio = CLS_CONCEPTO.CreaSobreGiro(ClaveTrab.Clave.Trim(), Periodo.SecuenciaActual, Total, Periodo.Clave.Trim)
                    ' SGIRO stores the size of a negative net. Example: PERC 1000, DEDU 1300 gives
                    ' Total -300, SGIRO 300, and the chosen payment bucket below still receives
                    ' -300.
                    If Total < 0 Then
                        Sgiro = Total * -1
                        .Item("SGIRO").Total = Sgiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card and cheque payers, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO rather than
    ''' minus DEDU. Example: PERC 10000 with 51 = 500, 59 = 200, 65 = 300 and REDO = 0 gives 9000.
    ''' For other payment types CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Only cash payers get TOTA set; for other types TOTA keeps its earlier value, unlike
    ''' c_CHEQ_NOMINA_ELECTRONICA_, which clears it.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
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


    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_CONCEPTO
        Try

            ' EXEN is assigned, not added to, at the end, so no reset of the concept is needed.
            Dim TotalExentos As Double = 0

            For Each X In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" and nonzero Total) or key
                ' "49": concept 49 adds its Exento whatever its type or total.
                If X.TipoConcepto.Trim = "P" And X.Total <> 0 Or X.Clave.Trim = "49" Then
                    TotalExentos = TotalExentos + X.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TotalExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. Example: 40 gives 0.4, so EXEN 1000 splits into
                ' EXDED 400 and EXNDE 600. When the factor is zero, EXDED and EXNDE keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FactorPor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * FactorPor
                    Dim NoDeducible As Double = .Item("EXEN").Total - Deducible

                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The wrapper only adds this routine's name to any error message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_CONCEPTO
        Dim CuentaConcepto As String
        Try
            ' All three accumulators are cleared because the loop adds to them. Spaces are
            ' stripped from both key lists in gPARAMS02 before matching.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each X In mCONCEPTOS

                ' The list is wrapped in commas, so a list "01, 02" becomes ",01,02," and key "01"
                ' is searched as ",01,", which matches, while key "1" is searched as ",1," and
                ' does not.
                CuentaConcepto = X.Clave.Trim & ","
                ' InStr returns a position. Combined with And, the result is nonzero only when the
                ' key is a whole entry of the list and the other three tests hold. The rate is
                ' multiplied as stored, unlike FactorSubcidio, which is divided by 100. Example: a
                ' base of 10000 at 0.02 adds 200.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & CuentaConcepto) And _
                   X.TipoConcepto.Trim = "P" And X.Total <> 0 And X.Totaliza = True Then
                    mCONCEPTOS.Item("2%SN").Total += X.Total * gPARAMS02._2PorcientoSobreNomina
                    ' B2%N sums the same base without the rate, so 2%SN equals B2%N times the rate
                    ' while the rate stays unchanged during the loop.
                    mCONCEPTOS.Item("B2%N").Total += X.Total
                End If

                ' This base takes every concept whose key occurs in the list. It has no type,
                ' total or Totaliza filter, and the key must match a whole comma-delimited entry.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & X.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += X.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies incapacity and absence days into DINCAP and DAUS, then zeroes CHEQ for card or cheque
    ''' payers and TOTA for every other type, including blank or unrecognised ones. TARJ is not
    ''' cleared.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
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

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The innermost With is the concept collection, so every .Item below is a concept; the
            ' worker and period are reached by name.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasDelMes As Integer
                        Dim SALARIO_BASE As Double
                        Dim Pyt50 As Double


                        DiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), _
                                                          Month(mPERIODO.FechaInicial))

                        Pyt50 = .Item("50").Total
                        ' The routine runs only when 01A has a captured value. Cap1 is in foreign
                        ' currency and is converted with TipoCambio; Cap3 is taken as it is.
                        ' Example: Cap1 500 at rate 20 gives 01A 10000 and a base of 5000. With
                        ' only Cap2 set, 01A is not recomputed and the base stays 0.
                        If .Item("01A").Cap1 <> 0 Or _
                           .Item("01A").Cap2 <> 0 Or _
                           .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                SALARIO_BASE = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                SALARIO_BASE = .Item("01A").Total / 2
                            End If

                            ' Concept 61 takes its first nonzero capture. With none, it becomes
                            ' base minus 65A and is saved as a captured Cap1 with an incidence.
                            ' Example: base 5000 and 65A 800 give 4200. Later runs then take the
                            ' Cap1 branch and keep 4200 even if 01A changes.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = SALARIO_BASE - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                'Para cuando se calcula y salva!!
                            End If

                            ' CHEQ is read as earlier formulas left it, so it must already hold
                            ' this period's amount. Cap1 keeps the amount before CHEQ, and each
                            ' run subtracts CHEQ from it into Total.
                            If .Item("50").Cap1 <> 0 Then

                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                            ' Cap2 and Cap3 are used as they are, without subtracting CHEQ and
                            ' without marking the concept captured.
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else

                                ' On a first run Cap1 is seeded from concept 61. Example: 61 =
                                ' 4200 and CHEQ 1200 give Cap1 4200 and Total 3000.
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
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_CONCEPTO
        Try

            For Each X In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, X.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles perceptions (type "P", any case) whose Total is still zero, so amounts already set
    ''' by formulas are left alone, along with their Exento and Gravado. A captured one takes its
    ''' first nonzero Cap1, Cap2 or Cap3, else 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado = True Then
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
                    ' Gravado equals the whole Total only when ClaseCon is exactly "NORMAL", with
                    ' no trimming; any other class gives 0. Exento is cleared first.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to the PGR bucket chosen by the regulation
    ''' number: 80 to PGR1, 86 to PGR2, 79 to PGR3, and any other number adds nothing. Example:
    ''' Total 3000, Exento 1000, Reglamento 86 adds 2000 to PGR2. It only adds, so repeated calls
    ''' for the same concept keep increasing the bucket.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 : mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 : mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the perceptions helper, every deduction is processed whatever its current Total, so a
    ''' captured deduction's Total is overwritten from its captures on each run.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado = True Then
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
                        ' An uncaptured deduction is recalculated from its balance only when
                        ' AplicaSaldos is set and the concept keeps a balance; otherwise its Total
                        ' is left as it is.
                        If AplicaSaldos = True Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are cleared for
                    ' every deduction.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that lies strictly before now, at
    ''' midnight. Example: a hire on 15/3 returns this year's 15/3 when today is 10/6, and last
    ''' year's 15/3 when today is 1/2.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strFecha As String
        Dim intDif As Integer
        Dim dtmstringFecha As Date

        Dim intMes As Integer
        Dim intDia As Integer

        intMes = FechaIngreso.Month
        intDia = FechaIngreso.Day


        ' A 29 February hire maps to 28 February when the target year is not a leap year, because
        ' that date would not exist.
        If (intMes = 2 And intDia = 29 AndAlso System.DateTime.IsLeapYear(Date.Now.Year) = False) Then
            strFecha = CStr(intDia - 1) & "/" & CStr(intMes) & "/" & Date.Now.Year.ToString()

        Else
            strFecha = CStr(intDia) & "/" & CStr(intMes) & "/" & Date.Now.Year.ToString()
        End If


        dtmstringFecha = Convert.ToDateTime(strFecha)
        intDif = DateDiff(DateInterval.Day, dtmstringFecha, Date.Now)

        ' On the anniversary day itself the gap to now is under one day, so DateDiff gives 0 and
        ' the previous year's date is returned.
        If (intDif > 0) Then
            Return dtmstringFecha
        Else
            If (intMes = 2 And intDia = 29 AndAlso System.DateTime.IsLeapYear(Date.Now.Year - 1) = False) Then
                strFecha = CStr(intDia - 1) & "/" & CStr(intMes) & "/" & CStr(Date.Now.Year - 1)
            Else
                strFecha = CStr(intDia) & "/" & CStr(intMes) & "/" & CStr(Date.Now.Year - 1)

            End If
            Return Convert.ToDateTime(strFecha)
        End If
    End Function


End Class
