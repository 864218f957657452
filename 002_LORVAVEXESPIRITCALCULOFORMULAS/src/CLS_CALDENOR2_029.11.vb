' Computes a worker's payroll totals for one period by reading and rewriting the Total (and
' sometimes Cap1, Capturado or Exento) of concepts in the shared mCONCEPTOS collection, looked up
' by key such as "PERC", "DEDU" or "CHEQ". Totals feed each other, so order matters: DEDU has to
' be summed before the net-pay methods read PERC minus DEDU, EXEN before its deductible split, and
' CHEQ before c_01A_DIVISAS_EXTRANJERAS_ subtracts it. Global gPARAMS02 supplies rates, the
' exchange rate and comma-separated key lists. Every method catches its own exceptions and shows
' them in a MessageBox, so a missing key leaves totals written up to that point and does not stop
' the run.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports System.Windows.Forms


Imports System.Math


Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO



    ''' <summary>
    ''' Sums Total into DEDU for concepts whose trimmed TipoConcepto is exactly "D" and whose
    ''' Totaliza is True. The comparison is case-sensitive, so a lowercase "d" is skipped.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_CONCEPTO

            ' Zeroing first keeps repeated runs from adding onto last run's sum. An absent "DEDU"
            ' key throws here, before any summing.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "D") And (Concepto.Totaliza = True) Then
                    mCONCEPTOS.Item("DEDU").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, written to exactly one of TARJ, CHEQ or TOTA by the trimmed,
    ''' uppercased TipoPago. For example, PERC 10000, DEDU 2500 and TipoPago " cheque " give CHEQ
    ''' 7500, with TARJ and TOTA at 0. Any other payment type leaves all three at 0, and a negative
    ''' net is stored as is.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total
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
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step first.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim idx As Integer

            With mCONCEPTOS
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' CreaSobreGiro runs, and SGIRO is rewritten, only when DEDU is nonzero. With no
                ' deductions, SGIRO keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    idx = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Total, mPERIODO.Clave.Trim)

                    ' For example, PERC 3000 and DEDU 3400 give Total -400, so SGIRO becomes 400.
                    ' The routed CHEQ, TARJ or TOTA still receives -400.
                    If Total < 0 Then
                        Dim Sobregiro As Double = Total * (-1)

                        .Item("SGIRO").Total = Sobregiro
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

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only card or cheque payers get CHEQ1. It is PERC minus concepts 51, 59, 65 and REDO,
            ' not minus DEDU. Cash payers keep their previous CHEQ1.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Card and cheque payers keep their previous TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds EXEN from the Exento of every perception with a nonzero Total, plus concept "49"
    ''' whatever its type or total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_CONCEPTO
            Dim mEXENTOS As Double = 0

            For Each Concepto In mCONCEPTOS
                ' VB's non-short-circuit And/Or evaluates every operand, so a null Clave or
                ' TipoConcepto throws even when the other side already decides.
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or (Concepto.Clave.Trim = "49") Then
                    mEXENTOS += Concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits EXEN by FactorSubcidio read as a percent. EXEN 1000 with factor 30 gives EXDED 300
    ''' and EXNDE 700. A factor of 0 leaves both targets unchanged.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * factor
                    Dim Gravable As Double = .Item("EXEN").Total - Deducible

                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = Gravable
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Wraps GENERA_PERCEPCION_GRAVADA_ so its exceptions are reported under this method's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the payroll-tax amount 2%SN, its base B2%N and the IETU base BIETU from key lists
    ''' in gPARAMS02. All three are zeroed first so reruns do not accumulate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim tmpClave As String

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each Concepto In mCONCEPTOS
                ' The trailing comma, with a leading comma added at the search, anchors the match
                ' to a whole key. With list "01, 10" the haystack is ",01,10,", so key "1"
                ' searches ",1," and is not found.
                tmpClave = Concepto.Clave.Trim & ","

                ' InStr returns a position, not a Boolean. Bitwise And with True (-1) keeps it
                ' nonzero on a match and 0 otherwise.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & tmpClave) And
                       Concepto.TipoConcepto.Trim = "P" And
                       Concepto.Total <> 0 And
                       Concepto.Totaliza Then

                    ' The rate is multiplied directly rather than divided by 100 as FactorSubcidio
                    ' is, so a Total of 5000 at 0.02 adds 100.
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += Concepto.Total
                End If

                ' The IETU base also matches the whole key, and it ignores type, total and
                ' Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & tmpClave) Then
                    mCONCEPTOS.Item("BIETU").Total += Concepto.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies incapacity and absence days into DINCAP and DAUS, then clears one pay target. Card
    ''' and cheque payers both clear CHEQ, and any other payment type, including blank, clears TOTA.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Acts only when 01A has a nonzero Cap1, Cap2 or Cap3. It derives 01A, then 61 from 01A, then
    ''' 50 from 61 and CHEQ.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With governs, so every bare .Item below is a lookup in
                    ' mCONCEPTOS.
                    With mCONCEPTOS
                        Dim NumDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim Division50 As Double = .Item("50").Total
                        Dim Division50Redondeada As Double
                        Dim mINFONAVIT As Double

                        If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then
                            ' Cap1 is a foreign amount converted by TipoCambio, while Cap3 is
                            ' taken as is. If only Cap2 is set, 01A keeps its Total and mINFONAVIT
                            ' stays 0.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mINFONAVIT = .Item("01A").Total / 2

                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mINFONAVIT = .Item("01A").Total / 2

                            End If

                            ' A captured value for 61 wins in the order Cap1, Cap2, Cap3. Only
                            ' when none is set is 61 derived.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else

                                ' For example, Cap1 500 at TipoCambio 20 gives 01A 10000, so
                                ' mINFONAVIT is 5000. With 65A at 800, 61 becomes 4200.
                                .Item("61").Total = mINFONAVIT - .Item("65A").Total
                                ' Storing the result in Cap1 and marking it captured sends later
                                ' runs down the Cap1 branch, so the value fixed on the first run
                                ' is reused.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                            ' from it into Total.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' Seeds 50 from 61. Continuing the example, Cap1 is 4200, and a
                                ' CHEQ of 1000 leaves Total 3200.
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


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills perceptions whose Total is still 0. A captured one takes the first nonzero of Cap1,
    ''' Cap2, Cap3. Perceptions that already have a Total are left alone.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal Operacion As String)

        Dim Concepto As CLS_CONCEPTO

        Try

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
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
                    ' Runs for every zero-total perception, captured or not. Exento is cleared,
                    ' and Gravado copies Total only when ClaseCon is exactly "NORMAL", with no
                    ' trim and case-sensitive.
                    Concepto.Exento = 0
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or
    ''' 79. Other values are ignored. This method never zeroes those totals, so repeated calls keep
    ''' adding.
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
    ''' Handles every deduction regardless of its current Total. Captured ones take the first
    ''' nonzero of Cap1, Cap2, Cap3. Otherwise, when AplicaSaldos is set and the concept manages a
    ''' balance, fnCALCULaSALDoCONCEPTo computes it from mSALDOS and Operacion.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal AplicaSaldos As Boolean, _
                                 ByVal Operacion As String)

        Dim Concepto As CLS_CONCEPTO

        Try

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
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are reset whatever
                    ' branch ran above.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today, using this year's
    ''' day and month or else last year's.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim NumDias As Integer
        Dim UltimoAniversario As Date
        Dim FechaString As String

        'obtengo mes y día del mes de FechaIngreso
        Dim vMES As Integer = FechaIngreso.Month
        Dim vDIA As Integer = FechaIngreso.Day

        ' A February 29 hire has no date in a non-leap year, so day 28 is used instead, which
        ' keeps ParseExact from throwing.
        If vMES = 2 And
       vDIA = 29 AndAlso
       Not DateTime.IsLeapYear(DateTime.Now.Year) Then

            FechaString = (vDIA - 1) & "/" & vMES & "/" & DateTime.Now.Year.ToString

        Else

            FechaString = vDIA & "/" & vMES & "/" & DateTime.Now.Year.ToString

        End If


        ' The string is day/month/year, and it is parsed in that order whatever the current
        ' culture.
        UltimoAniversario = DateTime.ParseExact(FechaString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts calendar-day boundaries. On the anniversary itself the result is
        ' 0, so the previous year's date is returned.
        NumDias = DateDiff(DateInterval.Day, UltimoAniversario, DateTime.Now)

        ' For example, a hire on day 15 of month 3 checked in month 6 gives a positive count and
        ' this year's date. Checked in month 1, the count is negative and last year's date is
        ' returned.
        If NumDias > 0 Then
            fnUltimoAniversario = UltimoAniversario
        Else

            ' Applies the same February 29 substitution for the previous year's leap status.
            If vMES = 2 And
           vDIA = 29 AndAlso
           Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then

                FechaString = (vDIA - 1) & "/" & vMES & "/" & (DateTime.Now.Year - 1)
            Else

                FechaString = vDIA & "/" & vMES & "/" & (DateTime.Now.Year - 1)
            End If


            fnUltimoAniversario = DateTime.ParseExact(FechaString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

    End Function

End Class
