' These formulas fill the Total of payroll concepts in a shared collection keyed by clave, each
' reading totals that earlier formulas must already have set (PERC, DEDU, EXEN, CHEQ, 65A) and
' writing others. The worker's TipoPago, trimmed and upper-cased, decides which of CHEQ, TARJ or
' TOTA receives the net pay. Settings such as the exchange rate, the subsidy factor and the
' concept lists come from gPARAMS02. Each method catches its own exceptions and shows them in a
' message box, so a missing key stops only that formula and the calculation carries on. The
' functions declare no return type and set no result, so callers get Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.COLECCIONES

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Runs only for TARJETA or CHEQUE; any other payment type leaves CHEQ1 as it was. Only the
    ''' four concepts 51, 59, 65 and REDO are taken off PERC, not the whole of DEDU. Example: PERC
    ''' 10000, 51 = 500, 59 = 200, 65 = 300, REDO = 0 gives CHEQ1 = 9000.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Calculo del Cheque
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
    ''' Sets TOTA to PERC − DEDU only for EFECTIVO, e.g. 8000 − 1500 = 6500, so PERC and DEDU must
    ''' already be totalled. Other payment types leave TOTA untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '14/10/2011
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

            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADORc : mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 As CLS_PERIODO : mPERIODO2 = mPERIODO
                Dim Neto As Double = 0

                Neto = .Item("PERC").Total - .Item("DEDU").Total

                ' All three payout keys are cleared first, so a worker whose payment type changed
                ' keeps no amount from an earlier run in another key. An unrecognised TipoPago
                ' leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' Exactly one key gets the net. Each branch exits at once, which ends the whole
                ' function from inside the With block.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                    Exit Function
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                    Exit Function
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                    Exit Function
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up Exento across perception concepts ("P", compared without upper-casing) whose Total
    ''' is nonzero, so zero-total perceptions add nothing even if Exento holds a value. EXEN is
    ''' overwritten, not accumulated, and is zero if nothing qualifies.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim tExentos As Double = 0.0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Then
                    tExentos += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = tExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into EXDED and EXNDE by FactorSubcidio, read as a percentage. Example: EXEN
    ''' 1200, factor 25 gives 0.25, so EXDED = 300 and EXNDE = 900. A factor of zero skips the split
    ''' and leaves both keys at their previous values. c_EXEN_EXENTOS_NOMINA_ must run first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mSubsidio As Double = .Item("EXEN").Total * mFactor
                    Dim mNoSubsidio As Double = .Item("EXEN").Total - mSubsidio

                    .Item("EXDED").Total = mSubsidio
                    .Item("EXNDE").Total = mNoSubsidio
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds only the error message around GENERA_PERCEPCION_GRAVADA_. The same three arguments are
    ''' passed straight through.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 2%SN is reset, then each listed perception that is nonzero and has Totaliza set adds Total
    ''' times _2PorcientoSobreNomina. The rate is applied as stored, not divided by 100. Example:
    ''' list "01, 02", concept 01 at 5000 and rate 0.02 add 100.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mClaveConcepto As String
            With mCONCEPTOS
                .Item("2%SN").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    ' The list is wrapped in commas and searched for ",key,", so only a whole
                    ' entry of Conceptos2pSn matches, the last one included.
                    mClaveConcepto = mCONCEPTO.Clave.Trim & ","
                    ' InStr returns 0 when the key is absent, which makes the combined And false.
                    ' Spaces are stripped from the list, so "01, 02" and "01,02" match alike.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClaveConcepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's day counts into DINCAP, DIAS and DAUS. It then zeroes CHEQ for TARJETA
    ''' or CHEQUE and TOTA for every other type, EFECTIVO and unknown types included; TARJ is not
    ''' touched.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 01A has a nonzero capture. Cap1 is converted with TipoCambio, while Cap3 is
    ''' taken as is. If only Cap2 is set, neither branch runs: 01A keeps its Total and Dolares stays
    ''' 0. Dolares is half of 01A's total. Example: Cap1 100 at rate 20 gives 2000, so Dolares =
    ''' 1000.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADORc : mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 As CLS_PERIODO : mPERIODO2 = mPERIODO
                Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS : mCONCEPTOS2 = mCONCEPTOS
                Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO2.FechaInicial), Month(mPERIODO2.FechaInicial))
                Dim Base As Double = .Item("50").Total
                Dim ImpTotal As Double
                Dim Dolares As Double
                Dim mCONCEPTO50 As CLS_CONCEPTO
                Dim mCONCEPTO01 As CLS_CONCEPTO

                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        Dolares = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        Dolares = .Item("01A").Total / 2
                    End If

                    ' The first nonzero capture of 61 wins. With none, 61 = Dolares − 65A, e.g.
                    ' 1000 − 150 = 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = Dolares - .Item("65A").Total
                        ' Storing the computed value in Cap1 and marking 61 captured, with an
                        ' incidence for the worker, makes later calls take the Cap1 branch. They
                        ' reuse 850 instead of recomputing from Dolares.
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 keeps the amount before CHEQ, and each call subtracts CHEQ from
                        ' it into Total.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no capture, 50 is seeded from 61's total and then reduced by CHEQ,
                        ' e.g. 850 − 300 = 550. It is recorded as a capture the same way, so later
                        ' calls follow the Cap1 branch above.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CONCEPTOS PARA IETU
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the taxable part of one concept (Total − Exento) to PGR1, PGR2 or PGR3 for Reglamento
    ''' 80, 86 or 79; any other value adds nothing. Because it accumulates, callers must reset the
    ''' PGR totals before a pass, and calling it twice for one concept counts it twice. Example:
    ''' Total 3000, Exento 1000, Reglamento 86 adds 2000 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Touches only perceptions (case-insensitive "P") whose Total is still zero. Concepts already
    ''' carrying a nonzero Total are skipped entirely, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture in the order Cap1, Cap2,
                    ' Cap3, or zero if all are empty.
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

                    ' Exento is reset to zero, and the whole Total counts as Gravado only for
                    ' ClaseCon "NORMAL"; any other class gets zero Gravado.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, deductions are processed whatever their current Total. A capture takes
    ''' precedence over balance handling, and a non-captured deduction without balance handling
    ''' keeps its Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            ' Balance handling runs only when AplicaSaldos is set and the concept
                            ' manages a balance. It passes the saldos collection and Operacion
                            ' through to fnCALCULaSALDoCONCEPTo.
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions always end with zero Exento and zero Gravado, so they add nothing
                    ' to the exempt or taxable sums.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

End Class
