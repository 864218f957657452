' Payroll formula routines for CLS_RSA, each taking a worker, a period and a concept collection
' and writing the Total of concepts looked up by string key, such as net pay, exempt sums, taxable
' groups and the payroll-tax base. The routines share state only through those concept totals and
' the global gPARAMS02, so order matters: c_EXEN_DEDUCIBLE_ reads the EXEN total that
' c_EXEN_EXENTOS_NOMINA_ writes, and c_01A_DIVISAS_EXTRANJERAS_ reads CHEQ and 65A totals set
' earlier. Two protected helpers adjust deductions and taxable groups per concept, and
' fnUltimoAniversario derives a date from a hire date. Errors are shown in a message box rather
' than thrown.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Declared with no As clause and never assigned, so it returns Nothing; its only effect is the
    ''' writes into mCONCEPTOS.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception inside is shown in a message box and not rethrown, so the caller carries
        ' on with whatever totals were already written.
        Try
            ' For TARJETA or CHEQUE, net pay goes to CHEQ and TOTA is zeroed, so only one net-pay
            ' concept holds the amount. For example, PERC 10000 and DEDU 2500 give CHEQ 7500 and
            ' TOTA 0. A pay type other than the three tested leaves both totals untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
            Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("TOTA").Total = 0
                End With
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("CHEQ").Total = 0
                End With
            End If
        Catch ex1 As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex1.Message)
        End Try

    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Subtracts only concepts 51, 59, 65 and REDO from PERC instead of DEDU. For example,
            ' PERC 8000 with 300, 200, 500 and 0 gives CHEQ1 7000. For EFECTIVO or any other pay
            ' type, CHEQ1 is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
                Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = _
                    .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex1 As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex1.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Same cash branch as in c_CHEQ_NOMINA_ELECTRONICA_, but CHEQ is not zeroed here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex1 As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex1.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xEXEN As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Adds the Exento of every concept in the collection and then overwrites EXEN, so
            ' running it again gives the same total rather than doubling it.
            For Each mCONCEPTO In mCONCEPTOS
                xEXEN += mCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = xEXEN
        Catch ex1 As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex1.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim _FactorSubsdio As Double
            Dim xEXEN As Double
            Dim xNOEXEN As Double
            With mCONCEPTOS
                'Factor de subsidio DEL MOD_GLOBAL.gPARAMS02
                If gPARAMS02.FactorSubcidio <> 0 Then
                    _FactorSubsdio = gPARAMS02.FactorSubcidio / 100
                    xEXEN = .Item("EXEN").Total * _FactorSubsdio
                    xNOEXEN = .Item("EXEN").Total - xEXEN
                    .Item("EXDED").Total = xEXEN
                    .Item("EXNDE").Total = xNOEXEN
                End If
            End With

        Catch ex1 As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex1.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim xGR1 As Double
            Dim xGR2 As Double
            Dim xGR3 As Double
            Dim mCONCEPTO As CLS_CONCEPTO

            xGR1 = 0
            xGR2 = 0
            xGR3 = 0
            ' Groups the Gravado of each concept by its Reglamento code, labelled P, V and O in
            ' the inline comments. Other codes are ignored. The three PGR totals are overwritten,
            ' not added to.
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 'P
                        xGR1 += mCONCEPTO.Gravado
                    Case 86 'V
                        xGR2 += mCONCEPTO.Gravado
                    Case 79 'O
                        xGR3 += mCONCEPTO.Gravado
                End Select

            Next

            mCONCEPTOS.Item("PGR1").Total = xGR1
            mCONCEPTOS.Item("PGR2").Total = xGR2
            mCONCEPTOS.Item("PGR3").Total = xGR3

        Catch ex1 As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex1.Message)
        End Try
    End Function


    Public Function c_DOS_POR_CIENTO_SN_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim xClv As String

            'MOD_GLOBAL.gPARAMS02
            mCONCEPTOS.Item("2%SN").Total() = 0
            ' 2%SN is reset before the loop, so each run rebuilds it instead of adding to the
            ' previous result.
            For Each mCONCEPTO In mCONCEPTOS
                xClv = mCONCEPTO.Clave.Trim & ","
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its spaces removed, so only a whole key matches. Only nonzero
                ' perceptions (P) that totalize are counted.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & xClv) _
                    And mCONCEPTO.TipoConcepto.Trim = "P" _
                    And mCONCEPTO.Total <> 0 _
                    And mCONCEPTO.Totaliza Then

                    With mCONCEPTOS.Item("2%SN")
                        ' The rate is multiplied in as stored, with no division by 100, unlike
                        ' FactorSubcidio in c_EXEN_DEDUCIBLE_.
                        .Total() = .Total() + (mCONCEPTO.Total() * gPARAMS02._2PorcientoSobreNomina)
                    End With
                End If
            Next

        Catch ex1 As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex1.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total() = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total() = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total() = mTRABAJADOR.DiasAusentismo
            ' Unlike c_CHEQ_NOMINA_ELECTRONICA_, every pay type other than TARJETA or CHEQUE,
            ' including an empty one, zeros TOTA here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
            Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim xDT As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim xNOMINA As Double = mCONCEPTOS.Item("50").Total
                    Dim xTOTA_ As Double
                    With mCONCEPTOS
                        ' Runs only when at least one of the three captured values for 01A is
                        ' nonzero. Cap1 is converted with TipoCambio, Cap3 is taken as is, and
                        ' half the result is kept in xTOTA_. If only Cap2 is set, 01A is not
                        ' recalculated and xTOTA_ stays 0.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                xTOTA_ = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                xTOTA_ = .Item("01A").Total / 2
                            End If

                            ' A captured 61 value wins in order Cap1, Cap2, Cap3. Otherwise 61
                            ' becomes half of 01A minus 65A and is stored back into Cap1 as
                            ' captured, with an incidence recorded under the worker's key. For
                            ' example, Cap1 100 at rate 20 gives 01A 2000, xTOTA_ 1000, and with
                            ' 65A 150, 61 becomes 850.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = xTOTA_ - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            ' Only the Cap1 and default branches mark 50 as captured and record an
                            ' incidence. The default reads CHEQ, so CHEQ must already be
                            ' calculated. Continuing the example, 61 of 850 and CHEQ 500 give 50 a
                            ' total of 350.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3

                            Else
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
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & _
            ex.Message)
        End Try

    End Function

    Public Function c_IETU( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, _
                    mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnREGLAMENTO_IMPUESTOS( _
        ByVal mCONCEPTO As CLS_CONCEPTO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds Total minus Exento to the matching PGR group with +=, so the group totals must
            ' be reset before a pass over the concepts. c_PGR1_PERCEPCION_GRAVADA_ instead
            ' overwrites them from Gravado.
            Select Case mCONCEPTO.Reglamento
                Case 80 'P
                    mCONCEPTOS.Item("PGR1").Total += _
                        mCONCEPTO.Total() - mCONCEPTO.Exento
                Case 86 'V
                    mCONCEPTOS.Item("PGR2").Total += _
                        mCONCEPTO.Total() - mCONCEPTO.Exento
                Case 79 'O
                    mCONCEPTOS.Item("PGR3").Total += _
                        mCONCEPTO.Total() - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal AplicaSaldos As Boolean, _
        ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Only deductions (D) are touched. Captured ones take the first nonzero of Cap1,
                ' Cap2, Cap3, or 0 if none is set. Uncaptured ones are recalculated by
                ' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept keeps a
                ' balance.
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo = True Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Clearing Exento and Gravado on every deduction keeps deductions out of the
                    ' sums built by c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso before today. Dates are built as
    ''' day/month/year strings and parsed with that exact format, whatever the current culture.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As Date
        'Se extrae el Dia y el Mes de la fecha a evaluar
        Dim ADia As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        'Si el dia de ingreso es 29 de febrero , se reduce poniendole el dia 28
        Dim contador As Integer
        ' ADia holds the month. contador flags a February 29 hire date when the current year is
        ' not leap, so day 28 is used, because parsing 29/2 in such a year would throw.
        If ADia = 2 And Dia = 29 And Date.IsLeapYear(Date.Now.Year) = False Then
            contador = 1
        End If
        'Se declaran las variables a utilizar
        Dim cad As String, dat As Date
        Dim difDias As Integer
        If contador = 1 Then
            'Se forma la cadena de fecha.-
            cad = CStr((Dia - 1)) & "/" & ADia & "/" & Date.Now.Year.ToString
            'La cadena se convierte a fecha.-
            dat = Date.ParseExact(cad, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            'Se obtiene la diferencia en Dias entre la fecha a Evaluar y la de Ingreso
            difDias = DateDiff(DateInterval.Day, dat, Date.Now)
            ' DateDiff counts day boundaries from the anniversary to now, so an anniversary
            ' falling today gives 0 and falls through to last year's date. A future date gives a
            ' negative value and does the same. For example, a hire date of 15 March checked on 10
            ' January returns 15 March of the previous year.
            If difDias > 0 Then
                'Si la fecha a Evaluar esta mas reciente
                Return dat
            End If
        Else
            'Se forma la cadena de fecha.-
            cad = CStr(Dia) & "/" & ADia & "/" & Date.Now.Year.ToString
            'La cadena se convierte a fecha.-
            dat = Date.ParseExact(cad, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            'Se obtiene la diferencia en Dias entre la fecha a Evaluar y la de Ingreso
            difDias = DateDiff(DateInterval.Day, dat, Date.Now)
            If difDias > 0 Then
                'Si la fecha a Evaluar esta mas reciente
                Return dat
            End If
        End If

        'Si la fecha a Evaluar es mas antigua
        'Ver si cae en 29 de Febrero
        If ADia = 2 And Dia = 29 AndAlso Date.IsLeapYear(Date.Now.Year - 1) = False Then contador = 1 Else contador = 0
        ' Repeats the February 29 adjustment against the previous year's leap status, since that
        ' is the year now being built.
        If contador = 1 Then
            'Se forma la cadena de fecha.-
            cad = CStr((Dia - 1)) & "/" & ADia & "/" & CStr(Date.Now.Year - 1)
        Else
            'Se forma la cadena de fecha.-
            cad = CStr(Dia) & "/" & ADia & "/" & CStr(Date.Now.Year - 1)
        End If
        'La cadena se convierte a fecha.-
        Return Date.ParseExact(cad, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
