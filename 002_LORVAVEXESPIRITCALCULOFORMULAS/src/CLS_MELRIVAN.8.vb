' Computes per-worker concept totals in a CLS_COLLECTION_CONCEPTOS keyed by concept code. It
' covers the amount paid per payment type, the exempt total and its split by a subsidy factor,
' taxed totals grouped by a rule character, a rate on selected perceptions, a foreign-currency
' amount, and default captured values for perceptions and deductions. All methods read and write
' the shared collection, and several read global parameters from gPARAMS02. Order matters:
' c_EXEN_DEDUCIBLE_ reads EXEN written by c_EXEN_EXENTOS_NOMINA_, and c_01A_DIVISAS_EXTRANJERAS_
' subtracts the CHEQ total, so CHEQ must already be set. Exceptions are caught and shown in a
' message box, leaving any totals written before the failure in place.
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.DB_UTILERIAS
Imports System.Globalization

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    'CHEQ1
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' TipoPago is trimmed and uppercased, so "cheque " and "Tarjeta" both match; for any
            ' other type CHEQ1 keeps its previous value. Example: PERC 10000, 51 500, 59 200, 65
            ' 300, REDO 0 gives CHEQ1 = 10000 - 1000 = 9000.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    'TOTA
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only EFECTIVO writes TOTA, as PERC minus DEDU (for example 8000 - 1500 = 6500);
            ' other types leave TOTA untouched.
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
    ''' Computes PERC minus DEDU once and puts it in exactly one of TARJ, CHEQ or TOTA, chosen by
    ''' TipoPago; the nested With blocks add nothing because every reference is fully qualified.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TOTAL As Double

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        TOTAL = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        ' All three are zeroed before choosing, so a worker whose payment type
                        ' changed does not keep a stale amount in another concept. An unrecognised
                        ' type leaves all three at 0. Example: PERC 8000, DEDU 1500, TARJETA gives
                        ' TARJ 6500, CHEQ 0, TOTA 0.
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = TOTAL
                        Else
                            If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                                mCONCEPTOS.Item("CHEQ").Total = TOTAL
                            Else
                                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                                    mCONCEPTOS.Item("TOTA").Total = TOTAL
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double
            ' The sum starts from zero on every call, so EXEN is replaced rather than accumulated.
            ' Only P concepts with a nonzero Total count, plus concept 49 whatever its type or
            ' total. Example: P concepts with Exento 300 and 200 and concept 49 with Exento 100
            ' give EXEN 600.
            Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then 'SE AGREGA OMISION(49) DE APLICAR EL EXENTO
                    Total = Total + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With FactorSubcidio at 0, EXDED and EXNDE are not written and keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim TipoSub As Double
                    Dim dExeD As Double
                    Dim dExeND As Double

                    ' FactorSubcidio is read as a percentage: 40 becomes 0.4. With EXEN 1000 that
                    ' gives EXDED 400 and EXNDE 600, and the two always add back to EXEN.
                    TipoSub = gPARAMS02.FactorSubcidio / 100

                    dExeD = .Item("EXEN").Total * TipoSub
                    dExeND = .Item("EXEN").Total - dExeD

                    .Item("EXDED").Total = dExeD
                    .Item("EXNDE").Total = dExeND
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PGR1 As Double
            Dim PGR2 As Double
            Dim PGR3 As Double

            PGR1 = 0
            PGR2 = 0
            PGR3 = 0

            ' Reglamento is compared with character codes from Asc, so it holds a numeric code.
            ' Concepts with any other code add nothing. Gravado is summed over every concept
            ' whatever its type, and the three totals are replaced.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                'verificar REGLAMENTO UNA SOLA VEZ
                Select Case mCONCEPTO.Reglamento
                    Case Asc("P")
                        PGR1 += mCONCEPTO.Gravado
                    Case Asc("V")
                        PGR2 += mCONCEPTO.Gravado
                    Case Asc("O")
                        PGR3 += mCONCEPTO.Gravado
                End Select
            Next

            ' fnREGLAMENTO_IMPUESTOS adds Total minus Exento to these same three totals one
            ' concept at a time, while this method sums Gravado over the whole collection and
            ' overwrites them.
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xClv As String

            ' 2%SN is reset first because the loop only adds to it.
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Commas are placed on both sides because Conceptos2pSn is searched as a
                ' comma-separated list.
                xClv = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as true here. The
                ' concept must also be P, have a nonzero Total and have Totaliza set. The rate is
                ' applied as a plain multiplier, unlike FactorSubcidio, which is divided by 100.
                ' Example: list "1, 10", rate 0.02, concept 10 with Total 5000 adds 100.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", xClv) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS.Item("2%SN")
                        .Total = .Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies the worker's day counts straight into DINCAP, DVAC and DAUS. It then zeroes
            ' CHEQ for TARJETA or CHEQUE, and TOTA for every other type, including unrecognised
            ' ones; TARJ is not touched.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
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
        Try
            Dim Total As Double
            Dim DiasMes As Integer
            Dim DiasQuincena As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Total = .Item("50").Total

                        ' Nothing happens unless 01A has at least one nonzero capture.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is converted with TipoCambio and Cap3 is taken as is. When only
                            ' Cap2 is set, 01A.Total is unchanged and DiasQuincena stays 0.
                            ' Example: Cap1 1000 with TipoCambio 17 gives 01A 17000 and
                            ' DiasQuincena 8500.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = (.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                                DiasQuincena = .Item("01A").Total / 2
                            Else
                                If .Item("01A").Cap3 <> 0 Then
                                    .Item("01A").Total = (.Item("01A").Cap3)
                                    DiasQuincena = .Item("01A").Total / 2
                                End If
                            End If

                            ' For 61 the first nonzero capture wins, in the order Cap1, Cap2,
                            ' Cap3.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' With no capture, 61 becomes half of 01A minus 65A (8500 - 500 =
                                ' 8000 in the example). The value is written back to Cap1, marked
                                ' Capturado and recorded with InsertIncidencia, so a later run
                                ' takes the Cap1 branch and keeps it.
                                .Item("61").Total = DiasQuincena - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If


                            ' Only the Cap1 and derived branches subtract CHEQ and record an
                            ' incidence; Cap2 and Cap3 are copied without either.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' 50 is derived from 61's total minus CHEQ. Continuing the example
                                ' with CHEQ 3000: Cap1 becomes 8000 and Total 5000.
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
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only P concepts whose Total is still 0 are touched; concepts that already have a
                ' total keep their Exento and Gravado.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then

                    '<<10 Nov 2008>>'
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
                    ' Gravado equals Total only when ClaseCon is exactly "NORMAL": the comparison
                    ' is case-sensitive and untrimmed. Otherwise Gravado is 0, and Exento is
                    ' always reset.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds rather than assigns, so each call accumulates onto whatever PGR1 to PGR3
            ' already hold; calling it twice for one concept counts that concept twice.
            Select Case mCONCEPTO.Reglamento
                Case Asc("P")
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Asc("V")
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Asc("O")
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Deductions are matched case-insensitively on TipoConcepto.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes the first nonzero capture, or 0.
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
                        ' An uncaptured deduction is passed to fnCALCULaSALDoCONCEPTo only when
                        ' AplicaSaldos is set and the concept has IsManejaSaldo; otherwise its
                        ' Total is left as it was.
                        If AplicaSaldos Then
                            'SALDO DEL CONCEPTO
                            If mCONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions never carry exempt or taxed amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to today: this year's if it has
    ''' already passed, otherwise last year's. Example: someone who started in March gets this
    ''' year's March date when checked in June, and last year's when checked in January.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Año As Integer
        Dim Mes As Integer
        Dim Dia As Integer
        Dim xFech As Date
        Dim xFecha As String
        Dim xAña As Integer
        Dim Valor As Integer

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        ' A 29 February start date is moved to 28 February when the current year is not a leap
        ' year, so that ParseExact gets a valid date.
        If Mes = 2 And Dia = 29 And Date.IsLeapYear(Date.Now.Year) = False Then
            Valor = 1
        Else
            Valor = 0
        End If

        If Valor = 1 Then
            xFecha = (Dia - 1) & "/" & Mes & "/" & Now.Year.ToString
        Else
            xFecha = (Dia) & "/" & Mes & "/" & Now.Year.ToString
        End If

        ' The string is built day first, then month, then year, and is read in that order.
        xFech = Date.ParseExact(xFecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' The day difference is positive only when this year's anniversary is before today. An
        ' anniversary falling today gives 0 and so yields last year's date.
        xAña = DateDiff(DateInterval.Day, xFech, Date.Now())

        If xAña > 0 Then
            fnUltimoAniversario = xFech
        Else
            'Contemplate leap year
            'Ultimo aniversario debe ser el año pasado
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Now.Year - 1) = False Then
                    Valor = 1
                Else
                    Valor = 0
                End If
            End If


            If Valor = 1 Then
                xFecha = (Dia - 1) & "/" & Mes & "/" & (Now.Year - 1)
            Else
                xFecha = (Dia) & "/" & Mes & "/" & (Now.Year - 1)
            End If

            fnUltimoAniversario = Date.ParseExact(xFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
    End Function

End Class
